''' <summary>CD tracks (the kzAkRip drive, the CD dialog, CDDB), AVI and MIDI sources.</summary>
Public Class AvCdTests
    ''' <summary>Converts to Wave; gives the output's path, or the message of a failure.</summary>
    Private Function Convert(ByVal inPath As String) As String
        Dim outPath As String = TestWav.TempPath("")
        Dim msg As String = AppSetup.Convert(inPath, outPath, "Wave [16bit]")
        Return If(msg = LangReaderRead("Msg.Comp"), outPath & ".wav", msg)
    End Function

    <Fact>
    Public Sub CdDialogListsTracksAndDiscId()
        AppSetup.Init()
        MakeDisc(75, 150, 225)
        Using dlg As New CD(New Form)
            dlg.Show()
            Dim list As ListView = CType(dlg.Controls.Find("TrackList", True)(0), ListView)
            Assert.Equal({"0:01", "0:02", "0:03"}, list.Items.Cast(Of ListViewItem).Select(Function(i) i.SubItems(2).Text))
        End Using
        Dim cddb As New CDDBClass("tester")
        Assert.Equal(0, cddb.GetCDInfo(0))
        ' CDDB: digit sums of 2, 3 and 5 s = 0x0a; 8 s - 2 s = 6 s; 3 tracks.
        Assert.Equal("a000603", cddb.CDInfo.DiscID)
        Assert.Equal({150, 225, 375}, cddb.CDInfo.OffsetOfTracks)
    End Sub

    <Fact>
    Public Sub CddbQueriesAndReadsTheServer()
        AppSetup.Init()
        MakeDisc(75, 150, 225)
        Dim db As String = Path.Combine(TestWav.TempPath(""), "rock")
        Directory.CreateDirectory(db)
        File.WriteAllLines(Path.Combine(db, "0a000603"), {"# xmcd", "DISCID=0a000603", "DTITLE=Someone / An Album", "TTITLE0=One", "TTITLE1=Two", "TTITLE2=Three"})
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Dim server As New Threading.Thread(Sub() CDDBServer.Main({Path.GetDirectoryName(db), CStr(port)}))
        server.IsBackground = True
        server.Start()
        IniManager.Write("DATA", "CDDBServer", "127.0.0.1")
        IniManager.Write("DATA", "CDDBPort", port)
        Dim cddb As New CDDBClass("tester")
        Assert.Equal(0, cddb.GetCDInfo(0))
        Dim connected As Integer = -2
        For i As Integer = 1 To 20
            connected = cddb.ConnectServer()
            If connected <> -2 Then Exit For
            Threading.Thread.Sleep(100)
        Next
        Assert.Equal(0, connected)
        Assert.Equal(0, cddb.GetDataQuery())
        Assert.Equal(0, cddb.ReadData(0))
        cddb.ConnectionClose()
        Assert.Equal("rock", cddb.CDInfo.Category)
        Assert.Equal("Someone", cddb.CDInfo.DiscAuther)
        Assert.Equal("An Album", cddb.CDInfo.DiscTitle)
        Assert.Equal({"One", "Two", "Three"}, cddb.CDInfo.TrackTitles)
    End Sub

    <Fact>
    Public Sub CdTrackConvertsToWave()
        Dim disc As String = MakeDisc(30, 45)
        Dim outPath As String = Convert("CD0:" & PathSepString & "Track2.cda")
        Assert.Equal(ReadWavData(Path.Combine(disc, "02.wav")), ReadWavData(outPath))
    End Sub

    <Fact>
    Public Sub AviAudioConvertsToWave()
        Dim tone As Short() = TestWav.Tone(11025, 2)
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
        midi = MakeMidi(midi.Insert(midi.Length - 4, New String("x"c, (4 - midi.Length Mod 4) Mod 4)))
        Dim player As New AudioPlayerCore
        player.FileOpen(midi)
        Assert.Equal("", player.PlayerPlay())
        Assert.Equal(625, player.Length)
        player.Close()
        AppSetup.Init()
        IniManager.Write("DATA", "MidiStartWait", 0)
        IniManager.Write("DATA", "MidiEndWait", 0)
        ' Recorded by the clock while the file plays (44.1 kHz stereo).
        Assert.InRange(ReadWavData(Convert(midi)).Length / 88.2, 615, 5000)
    End Sub
End Class
