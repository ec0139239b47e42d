''' <summary>CD tracks (the kzAkRip drive, the CD dialog, CDDB), AVI and MIDI sources.</summary>
Public Class AvCdTests
    ''' <summary>Converts to Wave; gives the output's path, or the message of a failure.</summary>
    Private Function Convert(ByVal inPath As String) As String
        ' The path has no extension because AudioConvert is given the output name without one; on
        ' success the Wave output is that path plus ".wav".
        Dim outPath As String = TestWav.TempPath("")
        Dim msg As String = AppSetup.Convert(inPath, outPath, "Wave [16bit]")
        ' Success is recognised only by the result matching the language text Msg.Comp, so Init
        ' must have loaded the language file first; any other text comes back unchanged as the
        ' failure message.
        Return If(msg = LangReaderRead("Msg.Comp"), outPath & ".wav", msg)
    End Function

    <Fact>
    Public Sub CdDialogListsTracksAndDiscId()
        AppSetup.Init()
        ' Tracks of 75, 150 and 225 CD frames at 588 samples each and 44.1 kHz last exactly 1, 2
        ' and 3 seconds, which gives the lengths checked below.
        MakeDisc(75, 150, 225)
        Using dlg As New CD(New Form)
            dlg.Show()
            Dim list As ListView = CType(dlg.Controls.Find("TrackList", True)(0), ListView)
            Assert.Equal({"0:01", "0:02", "0:03"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
        End Using
        Dim cddb As New CDDBClass("tester")
        Assert.Equal(0, cddb.GetCDInfo(0))
        ' CDDB: digit sums of 2, 3 and 5 s = 0x0a; 8 s - 2 s = 6 s; 3 tracks.
        Assert.Equal("0a000603", cddb.CDInfo.DiscID)
        ' Offsets start after the 150-frame lead-in: 150, then 150 + 75 = 225, then 225 + 150 =
        ' 375.
        Assert.Equal({150, 225, 375}, cddb.CDInfo.OffsetOfTracks)
    End Sub

    <Fact>
    Public Sub CddbQueriesAndReadsTheServer()
        AppSetup.Init()
        MakeDisc(75, 150, 225)
        Dim db As String = StartCddb("rock")
        Dim cddb As New CDDBClass("tester")
        ' The calls run in this order: read the disc, connect, query, then read entry 0; each one
        ' returns 0 when it succeeds.
        Assert.Equal(0, cddb.GetCDInfo(0))
        Assert.Equal(0, cddb.ConnectServer())
        Assert.Equal(0, cddb.GetDataQuery())
        Assert.Equal(0, cddb.ReadData(0))
        ' The entry gone, the server answers 401 and the read fails instead of waiting forever.
        File.Delete(Path.Combine(db, "rock", "0a000603"))
        ' The read runs on its own task, so a read that never returns fails the test after 5
        ' seconds instead of blocking the whole run.
        Dim again As Threading.Tasks.Task(Of Integer) = Threading.Tasks.Task.Run(Function() cddb.ReadData(0))
        Assert.True(again.Wait(5000))
        Assert.Equal(-2, again.Result)
        ' The checks that follow expect the fields from the first, successful read to survive the
        ' failed second read.
        cddb.ConnectionClose()
        Assert.Equal("rock", cddb.CDInfo.Category)
        Assert.Equal("Someone", cddb.CDInfo.DiscAuther)
        Assert.Equal("An Album", cddb.CDInfo.DiscTitle)
        Assert.Equal({"One", "Two", "Three"}, cddb.CDInfo.TrackTitles)
    End Sub

    <Fact>
    Public Sub CddbDialogShowsMatchesAndReadsTheChosenOne()
        AppSetup.Init()
        MakeDisc(75, 150, 225)
        ' With the entry in two categories the query returns two matches, so the dialog waits for
        ' the user to pick one; index 1 is expected to be the rock entry.
        StartCddb("misc", "rock")
        ' As under a debugger: a control used from a thread that did not make it throws.
        Control.CheckForIllegalCrossThreadCalls = True
        Try
            Using d As New CDDBDialog(0, "tester"), t As New Timer With {.Interval = 100}
                ' The timer ticks on the UI thread while the modal dialog runs, and it acts only
                ' once btnOK is enabled, that is, once the matches are listed.
                AddHandler t.Tick, Sub()
                                       If d.btnOK.Enabled Then
                                           d.ListBox1.SelectedIndex = 1
                                           d.btnOK.PerformClick()
                                       End If
                                   End Sub
                t.Start()
                Assert.Equal(DialogResult.OK, d.ShowDialog())
                Assert.Equal("rock", d.p_CDDB.CDInfo.Category)
            End Using
        Finally
            ' This is reset in Finally so later tests, which share the process, do not run with
            ' the check on.
            Control.CheckForIllegalCrossThreadCalls = False
        End Try
    End Sub

    <Fact>
    Public Sub CddbDialogDisconnectedAtTheMatchChoiceEndsItsWorker()
        AppSetup.Init()
        MakeDisc(75, 150, 225)
        StartCddb("misc", "rock")
        Using d As New CDDBDialog(0, "tester"), t As New Timer With {.Interval = 100}
            AddHandler t.Tick, Sub()
                                   If d.btnOK.Enabled Then
                                       t.Stop()
                                       d.btnDisconnect.PerformClick()
                                   End If
                               End Sub
            t.Start()
            d.ShowDialog()
            ' The dialog's private worker thread is read by reflection; Join returning true means
            ' the thread ended after the disconnect.
            Dim worker As Threading.Thread = CType(GetType(CDDBDialog).GetField("Thrd", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(d), Threading.Thread)
            Assert.True(worker.Join(5000))
        End Using
    End Sub

    <Fact>
    Public Sub CdDialogTakesCddbTitlesOfALongerDisc()
        AppSetup.Init()
        MakeDisc(75)
        Using dlg As New CD(New Form)
            dlg.Show()
            ' The disc is changed for one of three tracks and the list is not refreshed.
            MakeDisc(75, 150, 225)
            StartCddb("rock")
            Dim bar As ToolBar = CType(dlg.Controls.Find("TBar", True)(0), ToolBar)
            ' The sixth toolbar button is pressed through its private click handler, as a real
            ' click would call it.
            CallPrivate(dlg, "TBar_ButtonClick", bar, New ToolBarButtonClickEventArgs(bar.Buttons(5)))
            Dim list As ListView = CType(dlg.Controls.Find("TrackList", True)(0), ListView)
            ' The list keeps its single row, so only the first of the entry's three titles is
            ' applied.
            Assert.Equal({"One"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.Text))
        End Using
    End Sub

    <Fact>
    Public Sub CdTrackConvertsToWave()
        ' Each track's tone is divided by its track number, so track 2 differs from track 1 and a
        ' wrong track would fail the comparison.
        Dim disc As String = MakeDisc(30, 45)
        Dim outPath As String = Convert("CD0:" & PathSepString & "Track2.cda")
        Assert.Equal(ReadWavData(Path.Combine(disc, "02.wav")), ReadWavData(outPath))
    End Sub

    <Fact>
    Public Sub AviAudioConvertsToWave()
        Dim tone As Short() = TestWav.Tone(11025, 2)
        ' The converted Wave must hold exactly the samples stored in the AVI's audio chunk.
        Assert.Equal(tone, ReadWavData(Convert(MakeAvi(TestWav.TempPath(".avi"), tone))))
    End Sub

    <Fact>
    Public Sub AviWithoutAudioIsReported()
        Dim msg As String = Convert(MakeAvi(TestWav.TempPath(".avi"), Nothing))
        Assert.Equal("Avi Reader (" & LangReaderRead("Err.Avi.ReadStream") & ")", msg)
    End Sub

    <Fact>
    Public Sub MidiPlaysAndConvertsWithItsLength()
        ' A path of 4n characters fills its UTF-16 bytes to Mono's 8-byte array end: no NUL follows.
        Dim midi As String = TestWav.TempPath(".mid")
        ' The x's are inserted before ".mid" to pad the length to a multiple of 4: for example, 37
        ' characters gain 3, while 40 gain none.
        midi = MakeMidi(midi.Insert(midi.Length - 4, New String("x"c, (4 - midi.Length Mod 4) Mod 4)))
        Dim player As New AudioPlayerCore
        player.FileOpen(midi)
        Assert.Equal("", player.PlayerPlay())
        Assert.Equal(625, player.Length)
        player.Close()
        AppSetup.Init()
        IniManager.Write("DATA", "MidiStartWait", 0)
        ' With both waits at zero, 625 ms of playing records about 625 × 88.2 = 55125 samples; the
        ' lower bound allows 10 ms less.
        IniManager.Write("DATA", "MidiEndWait", 0)
        ' Recorded by the clock while the file plays (44.1 kHz stereo).
        Assert.InRange(ReadWavData(Convert(midi)).Length / 88.2, 615, 5000)
    End Sub
End Class
