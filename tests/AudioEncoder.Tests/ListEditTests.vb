''' <summary>
''' Exercises editing of the main form's list: deleting completed rows, and carrying a normalize
''' percent typed on the effects tab into the selected row. AddRows writes a 441-frame mono tone
''' once and adds it n times through the private AddListItemFromFile.
''' </summary>
Public Class ListEditTests
    Private Shared Sub AddRows(ByVal f As frmMain, ByVal n As Integer)
        Dim p As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(441), 44100, 1)
        For i As Integer = 1 To n
            AppSetup.CallPrivate(f, "AddListItemFromFile", p, Nothing)
        Next
    End Sub

    <Fact>
    Public Sub DeleteCompletedRemovesEveryCompletedRow()
        Dim f As frmMain = AppSetup.MainForm()
        AddRows(f, 3)
        ' Column 1 is the status; rows count as completed when it equals the Msg.Comp text.
        f.lvwList.Items(0).SubItems(1).Text = LangReaderRead("Msg.Comp")
        f.lvwList.Items(1).SubItems(1).Text = LangReaderRead("Msg.Comp")
        f.mnuDelConvertedItem.PerformClick()
        Assert.Equal(1, f.lvwList.Items.Count)
        ' The row left over is the third one, which still shows the standby status it was added
        ' with.
        Assert.Equal(LangReaderRead("Msg.Standby"), f.lvwList.Items(0).SubItems(1).Text)
    End Sub

    <Fact>
    Public Sub NormalizePercentTypedOnTheEffectsTabGoesToTheSelectedRow()
        Dim f As frmMain = AppSetup.MainForm()
        AddRows(f, 1)
        ' Mono keeps no selection in a list view whose window is not made yet.
        Dim h As IntPtr = f.lvwList.Handle
        f.lvwList.Items(0).Selected = True
        ' The handler is called directly so the form picks up the selection before the effects
        ' controls are changed.
        AppSetup.CallPrivate(f, "lvwList_SelectedIndexChanged", f.lvwList, EventArgs.Empty)
        f.chkNormalize.Checked = True
        f.udNormalize.Text = "75"
        ' Column 11 holds the effects text, written as the localized effect name, ":75%" and a
        ' trailing space.
        Assert.Equal(LangReaderRead("efct.Normalize") & ":75% ", f.lvwList.Items(0).SubItems(11).Text)
    End Sub
End Class
