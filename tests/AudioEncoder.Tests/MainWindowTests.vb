''' <summary>
''' Drives frmMain end to end: start-up texts, saved options, dropped files and folders, encoding a
''' row, saving and reopening the encode list, the seek bar, the shutdown question dialog and the
''' file-name format. TaggedWave writes a quarter-second stereo tone and tags it, so new rows have
''' tag columns to fill. Row reads one cell, and the columns used are 0 name, 1 status, 2 format, 3
''' output folder, 4 title, 5 artist, 11 effects and 12 source path.
''' </summary>
Public Class MainWindowTests
    Private Shared Function Row(ByVal f As frmMain, ByVal i As Integer, ByVal col As Integer) As String
        Return f.lvwList.Items(i).SubItems(col).Text
    End Function

    Private Shared Function TaggedWave(ByVal dir As String, ByVal name As String) As String
        Dim p As String = TestWav.Write(Path.Combine(dir, name), TestWav.Tone(11025, 2), 44100, 2)
        ' The title is "T " plus the file name, so each row's tag can be told apart.
        Call New TagInfoManager(p).WriteTagInfo(New TagInfoManager.TagInfo("T " & name, "Art", "Alb", "", "2003", "1", "Rock"))
        Return p
    End Function

    <Fact>
    Public Sub StartsWithTheLanguageTextsOnMenusToolbarTabsAndColumns()
        Dim f As frmMain = AppSetup.MainForm()
        Assert.Equal("&File", f.mnuFile.Text)
        Assert.Equal("Open F&older...", f.mnuOpenFolder.Text)
        Assert.Equal("Start", f.TBar.Buttons(2).Text)
        Assert.Equal("File Name", f.lvwList.Columns(0).Text)
        ' Thirteen columns, indexed 0 to 12; the source path sits in the last one.
        Assert.Equal(13, f.lvwList.Columns.Count)
        Assert.Equal("Format", f.FlatTab.Buttons(0))
        Assert.Equal("AudioEncoder 1.00", f.Text)
        Assert.True(f.cbGenre.Items.Contains("Rock"))
        Assert.Equal(700, f.Width)
        Assert.Equal(150, f.lvwList.Columns(0).Width)
    End Sub

    <Fact>
    Public Sub SavedOptionsAreAppliedToTheList()
        Dim f As frmMain = AppSetup.MainForm()
        IniManager.Write("DATA", "ListBgColor", Color.Yellow.ToArgb())
        ' IniDataLoad rereads the settings written just before; the white background is written
        ' back afterwards so later forms start as usual.
        f.IniDataLoad()
        Assert.Equal(Color.Yellow.ToArgb(), f.lvwList.BackColor.ToArgb())
        IniManager.Write("DATA", "ListBgColor", Color.White.ToArgb())
    End Sub

    <Fact>
    Public Sub DroppedFilesAndFoldersBecomeRowsWithTheirTags()
        Dim f As frmMain = AppSetup.MainForm()
        Dim dir As String = Directory.CreateDirectory(TestWav.TempPath("")).FullName
        Dim a As String = TaggedWave(dir, "a.wav")
        Directory.CreateDirectory(Path.Combine(dir, "sub"))
        TaggedWave(Path.Combine(dir, "sub"), "b.wav")
        File.WriteAllText(Path.Combine(dir, "notes.txt"), "x")
        ' Drops one file and one folder; notes.txt lies beside a.wav, not in the dropped folder,
        ' so the two rows are a.wav and sub/b.wav.
        Dim data As New DataObject(DataFormats.FileDrop, New String() {a, Path.Combine(dir, "sub")})
        ' Any dialog the drop opens is dismissed instead of blocking the test.
        AppSetup.DismissDialogs()
        AppSetup.CallPrivate(f, "lvwList_DragDrop", f.lvwList, New DragEventArgs(data, 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy))
        Assert.Equal(2, f.lvwList.Items.Count)
        ' The row text is the file name without its extension.
        Assert.Equal("a", f.lvwList.Items(0).Text)
        Assert.Equal("T a.wav", Row(f, 0, 4))
        Assert.Equal("Art", Row(f, 0, 5))
        Assert.Equal("Wave [16bit]", Row(f, 0, 2))
        Assert.Equal(a, Row(f, 0, 12))
    End Sub

    <Fact>
    Public Sub StartWritesAn8BitWaveWithTheRowsTags()
        Dim f As frmMain = AppSetup.MainForm()
        Dim dir As String = Directory.CreateDirectory(TestWav.TempPath("")).FullName
        AppSetup.CallPrivate(f, "AddListItemFromFile", TaggedWave(dir, "c.wav"), Nothing)
        Dim item As ListViewItem = f.lvwList.Items(0)
        ' Edits the row before starting: 8-bit Wave, an "out" subfolder, a new title, and the
        ' effects normalize to 90% and mixdown.
        item.SubItems(2).Text = "Wave [8bit]"
        item.SubItems(3).Text = Path.Combine(dir, "out")
        item.SubItems(4).Text = "New Title"
        item.SubItems(11).Text = "Normalize:90% Mixdown"
        f.mnuEncodeStart.PerformClick()
        Assert.Equal(LangReaderRead("Msg.Comp"), Row(f, 0, 1))
        ' The output keeps the source's file name, placed in the folder from column 3.
        Dim outFile As String = Path.Combine(dir, "out", "c.wav")
        Dim tag As TagInfoManager.TagInfo = New TagInfoManager(outFile).ReadTagInfo()
        Assert.Equal("New Title", tag.Title)
        ' The artist was not edited, so it comes from the source file's tag.
        Assert.Equal("Art", tag.Artist)
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf LangReaderRead
        Dim rate, ch, bits, block, para, max As Integer
        d.Init(ConverterModule.AudioFormatType.Wave, outFile, rate, ch, bits, block, para, max)
        d.Close()
        ' Mixdown from the stereo source shows up as one channel.
        Assert.Equal(8, bits) : Assert.Equal(1, ch)
    End Sub

    <Fact>
    Public Sub ARowWithNoOutputFolderShowsAnErrorInItsStatus()
        Dim f As frmMain = AppSetup.MainForm()
        AppSetup.CallPrivate(f, "AddListItemFromFile", TaggedWave(Directory.CreateDirectory(TestWav.TempPath("")).FullName, "d.wav"), Nothing)
        f.lvwList.Items(0).SubItems(3).Text = ""
        f.mnuEncodeStart.PerformClick()
        Assert.NotEqual(LangReaderRead("Msg.Comp"), Row(f, 0, 1))
        ' A status that is neither completed nor standby is the error text the row shows.
        Assert.NotEqual(LangReaderRead("Msg.Standby"), Row(f, 0, 1))
    End Sub

    <Fact>
    Public Sub TheEncodeListComesBackAndAChangedOneIsRefused()
        Dim f As frmMain = AppSetup.MainForm()
        Dim dir As String = Directory.CreateDirectory(TestWav.TempPath("")).FullName
        ' The non-ASCII name checks that the saved list keeps Unicode text.
        AppSetup.CallPrivate(f, "AddListItemFromFile", TaggedWave(dir, "日本の曲_ünïcødé.wav"), Nothing)
        AppSetup.CallPrivate(f, "AddListItemFromFile", TaggedWave(dir, "f.wav"), Nothing)
        ' Snapshot of every cell of every row, so the whole list can be compared after a reload.
        Dim Rows As Func(Of String()()) = Function() f.lvwList.Items.Cast(Of ListViewItem)().Select(Function(i) i.SubItems.Cast(Of ListViewItem.ListViewSubItem)().Select(Function(s) s.Text).ToArray()).ToArray()
        Dim saved As String()() = Rows()
        Assert.Equal("T 日本の曲_ünïcødé.wav", saved(0)(4))
        Dim list As String = Path.Combine(dir, "list.ael")
        f.SaveEncodeList(list)
        f.lvwList.Items.Clear()
        f.OpenEncodeList(list)
        Assert.Equal(saved, Rows())

        Dim bytes As Byte() = File.ReadAllBytes(list)
        ' Flipping the lowest bit of byte 3 changes the saved file, so the form must reject it
        ' when opening.
        bytes(3) = bytes(3) Xor CByte(1)
        File.WriteAllBytes(list, bytes)
        f.lvwList.Items.Clear()
        Dim seen As List(Of String) = AppSetup.DismissDialogs()
        f.OpenEncodeList(list)
        Assert.Empty(f.lvwList.Items)
        Assert.NotEmpty(seen)
        ' The refused open leaves the file's bytes untouched.
        Assert.Equal(bytes, File.ReadAllBytes(list))
    End Sub

    <Fact>
    Public Sub TheSeekBarTakesATrackHoursLong()
        Dim f As frmMain = AppSetup.MainForm()
        ' Five hours is 18,000,000 ms, which fits in Integer; the test passes if setting the value
        ' and then dropping Maximum back to 0 throws nothing.
        f.csSeeker.Maximum = 5 * 3600 * 1000
        f.csSeeker.Value = 4 * 3600 * 1000
        f.csSeeker.Maximum = 0
    End Sub

    <Fact>
    Public Sub TheShutdownQuestionShowsItsTextAndStopsCountingWhenAnswered()
        Assert.Equal("Shut down?", New MsgDlg("AudioEncoder", "Shut down?", New String() {"OK", "Cancel"}).Label1.Text)
        Dim d As New MsgDlg("AudioEncoder", "Shut down?", New String() {"OK", "Cancel"}, 0, 2000)
        Dim click As New Timer With {.Interval = 100}
        AddHandler click.Tick, Sub()
                                   click.Stop()
                                   ' Panel1.Controls(1) is the button that gives "Cancel"; the
                                   ' dialog's Tag holds the answer's text.
                                   DirectCast(d.Panel1.Controls(1), Button).PerformClick()
                               End Sub
        click.Start()
        d.ShowDialog()
        Assert.Equal("Cancel", d.Tag)
        Assert.False(d.Timer1.Enabled)
        d.Dispose()
        ' Nothing is clicked here, so the dialog closes by itself and answers "OK", with its timer
        ' stopped.
        d = New MsgDlg("AudioEncoder", "Shut down?", New String() {"OK", "Cancel"}, 0, 1000)
        d.ShowDialog()
        Assert.Equal("OK", d.Tag)
        Assert.False(d.Timer1.Enabled)
        d.Dispose()
    End Sub

    <Fact>
    Public Sub FileNameFormatDropsDollarPiecesWhoseTagsAreEmpty()
        Dim f As frmMain = AppSetup.MainForm()
        Dim tag As New TagInfoManager.TagInfo("Song", "", "Alb", "", "", "", "")
        ' A piece between $ signs is dropped when its tag is empty: the empty artist removes "
        ' (%ARTIST%)" and leaves "Song - Alb".
        Assert.Equal("Song - Alb", AppSetup.CallPrivate(f, "FormatToString", "%TITLE%$ (%ARTIST%)$$ - %ALBUM%$", tag))
        tag.Artist = "X"
        Assert.Equal("Song (X) - Alb", AppSetup.CallPrivate(f, "FormatToString", "%TITLE%$ (%ARTIST%)$$ - %ALBUM%$", tag))
    End Sub
End Class
