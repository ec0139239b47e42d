''' <summary>
''' Drives LangEditor.frmMain through its private FileOpen and FileSave. A language file is a lang
''' element holding section elements with name and value attributes. Each section becomes one tree
''' node, and the selected node's value is shown and edited in txtValue. The saved file is read back
''' with a DataSet, so every section becomes a row of the "section" table.
''' </summary>
Public Class EditorTests
    Private Shared Sub CallPrivate(ByVal f As Object, ByVal name As String, ByVal ParamArray args() As Object)
        ' Looks up a non-public instance method by name and invokes it on the form with the given
        ' arguments.
        f.GetType().GetMethod(name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(f, args)
    End Sub

    <Fact>
    Public Sub OpensALanguageFileEditsAKeyAndSavesIt()
        Dim src As String = TestWav.TempPath(".xml"), dst As String = TestWav.TempPath(".xml")
        ' Two sections, so the tree gets two nodes in file order.
        File.WriteAllText(src, "<lang language=""English""><section name=""Msg.Comp"" value=""Completed"" /><section name=""Msg.Standby"" value=""Waiting"" /></lang>")
        Dim f As New LangEditor.frmMain()
        f.Show()
        CallPrivate(f, "FileOpen", src)
        Assert.Equal(2, f.tvElements.Nodes.Count)
        ' Selecting a node loads its value into txtValue; editing the text changes that section,
        ' and it is written out on save.
        f.tvElements.SelectedNode = f.tvElements.Nodes(1)
        Assert.Equal("Waiting", f.txtValue.Text)
        f.txtValue.Text = "Ready"
        CallPrivate(f, "FileSave", dst)
        f.Close()
        Dim ds As New DataSet()
        ds.ReadXml(dst)
        ' The DataSet names the table after the element and its columns after the attributes, so
        ' rows can be picked by name.
        Dim rows As DataRow() = ds.Tables("section").Select("name = 'Msg.Standby'")
        Assert.Equal("Ready", rows(0)("value"))
        ' The section that was not edited is saved with its original value.
        Assert.Equal("Completed", ds.Tables("section").Select("name = 'Msg.Comp'")(0)("value"))
    End Sub

    <Fact>
    Public Sub OpensAndSavesFilesWithoutSectionsOrWithoutAValue()
        Dim src As String = TestWav.TempPath(".xml"), dst As String = TestWav.TempPath(".xml")
        Dim f As New LangEditor.frmMain()
        f.Show()
        File.WriteAllText(src, "<lang language=""English""></lang>")
        CallPrivate(f, "FileOpen", src)
        ' A file with no sections opens to an empty tree, and saving it must still write a file.
        Assert.Equal(0, f.tvElements.Nodes.Count)
        CallPrivate(f, "FileSave", dst)
        Assert.True(File.Exists(dst))
        ' The first section has no value attribute; it must still load as a node without stopping
        ' the second one.
        File.WriteAllText(src, "<lang language=""English""><section name=""Msg.Comp"" /><section name=""Msg.Standby"" value=""Waiting"" /></lang>")
        CallPrivate(f, "FileOpen", src)
        Assert.Equal(2, f.tvElements.Nodes.Count)
        f.tvElements.SelectedNode = f.tvElements.Nodes(1)
        Assert.Equal("Waiting", f.txtValue.Text)
        f.Close()
    End Sub
End Class
