''' <summary>Makes the AVI, MIDI and CD-disc inputs of the AVI/MIDI/CD tests, and reads WAV data back.</summary>
Public Module AvCdFiles
    Private Function Chunk(ByVal id As String, ByVal ParamArray parts()() As Byte) As Byte()
        Dim body As New List(Of Byte)
        For Each p As Byte() In parts
            body.AddRange(p)
        Next
        Dim r As New List(Of Byte)(Text.Encoding.ASCII.GetBytes(id))
        r.AddRange(BitConverter.GetBytes(body.Count))
        r.AddRange(body)
        If body.Count Mod 2 = 1 Then r.Add(0)
        Return r.ToArray()
    End Function

    Private Function Ints(ByVal ParamArray v() As Integer) As Byte()
        Dim r As New List(Of Byte)
        For Each i As Integer In v
            r.AddRange(BitConverter.GetBytes(i))
        Next
        Return r.ToArray()
    End Function

    Private Function Fcc(ByVal s As String) As Byte()
        Return Text.Encoding.ASCII.GetBytes(s)
    End Function

    ''' <summary>A RIFF AVI with one stream: 16-bit stereo 44.1 kHz PCM audio (the samples given),
    ''' or with samples Nothing, one 2x2 frame of uncompressed video.</summary>
    Public Function MakeAvi(ByVal path As String, ByVal samples() As Short) As String
        Dim strh, strf, data As Byte(), id As String
        If samples Is Nothing Then
            strh = Chunk("strh", Fcc("vidsDIB "), Ints(0, 0, 1, 10, 0, 1, 16, 0, 0, 0))
            strf = Chunk("strf", Ints(40, 2, 2), New Byte() {1, 0, 24, 0}, Ints(0, 16, 0, 0, 0, 0))
            data = New Byte(15) {} : id = "00db"
        Else
            data = New Byte(samples.Length * 2 - 1) {}
            Buffer.BlockCopy(samples, 0, data, 0, data.Length)
            strh = Chunk("strh", Fcc("auds"), Ints(0, 0, 0, 0, 1, 44100, 0, samples.Length \ 2, data.Length, -1, 4, 0, 0))
            strf = Chunk("strf", New Byte() {1, 0, 2, 0}, Ints(44100, 176400), New Byte() {4, 0, 16, 0})
            id = "00wb"
        End If
        Dim avih As Byte() = Chunk("avih", Ints(100000, 0, 0, 0, 1, 0, 1, data.Length, 2, 2, 0, 0, 0, 0))
        File.WriteAllBytes(path, Chunk("RIFF", Fcc("AVI "), Chunk("LIST", Fcc("hdrl"), avih, Chunk("LIST", Fcc("strl"), strh, strf)), Chunk("LIST", Fcc("movi"), Chunk(id, data))))
        Return path
    End Function

    ''' <summary>A one-track MIDI file, 96 ticks a quarter: tempo 500000 us, after one quarter
    ''' 62500 us, a note lasting three quarters in all: 500 + 2 * 62.5 = 625 ms.</summary>
    Public Function MakeMidi(ByVal path As String) As String
        Dim trk As Byte() = {0, &HFF, &H51, 3, &H7, &HA1, &H20, 0, &H90, 60, 100, &H60, &HFF, &H51, 3, &H0, &HF4, &H24, &H81, &H40, &H80, 60, 0, 0, &HFF, &H2F, 0}
        Dim head As Byte() = {Asc("M"), Asc("T"), Asc("h"), Asc("d"), 0, 0, 0, 6, 0, 0, 0, 1, 0, 96, Asc("M"), Asc("T"), Asc("r"), Asc("k"), 0, 0, 0, CByte(trk.Length)}
        File.WriteAllBytes(path, head.Concat(trk).ToArray())
        Return path
    End Function

    ''' <summary>A folder of tracks (44.1 kHz 16-bit stereo WAVs) of the given lengths in CD frames
    ''' (588 samples each), set as the CD drive's disc.</summary>
    Public Function MakeDisc(ByVal ParamArray frames() As Integer) As String
        Dim dir As String = TestWav.TempPath("")
        Directory.CreateDirectory(dir)
        For i As Integer = 1 To frames.Length
            Dim n As Integer = i
            TestWav.Write(Path.Combine(dir, String.Format("{0:00}.wav", n)), TestWav.Tone(frames(n - 1) * 588, 2).Select(Function(v) CShort(v \ n)).ToArray(), 44100, 2)
        Next
        Environment.SetEnvironmentVariable("KZAKRIP_DISC", dir)
        Return dir
    End Function

    ''' <summary>Starts the CDDB server stand-in on a free port, with the entry of the disc
    ''' MakeDisc(75, 150, 225) makes in each category given, and points the settings at it; gives
    ''' the entries folder.</summary>
    Public Function StartCddb(ByVal ParamArray categories() As String) As String
        Dim db As String = TestWav.TempPath("")
        For Each c As String In categories
            Directory.CreateDirectory(Path.Combine(db, c))
            File.WriteAllLines(Path.Combine(db, c, "0a000603"), {"# xmcd", "DISCID=0a000603", "DTITLE=Someone / An Album", "TTITLE0=One", "TTITLE1=Two", "TTITLE2=Three"})
        Next
        Dim free As New TcpListener(IPAddress.Loopback, 0)
        free.Start()
        Dim port As Integer = CType(free.LocalEndpoint, IPEndPoint).Port
        free.Stop()
        Dim server As New Threading.Thread(Sub() CDDBServer.Main({db, CStr(port)}))
        server.IsBackground = True
        server.Start()
        IniManager.Write("DATA", "CDDBServer", "127.0.0.1")
        IniManager.Write("DATA", "CDDBPort", port)
        For i As Integer = 1 To 20
            Try
                Using New TcpClient("127.0.0.1", port)
                End Using
                Exit For
            Catch ex As SocketException
                Threading.Thread.Sleep(100)
            End Try
        Next
        Return db
    End Function

    Public Function ReadWavData(ByVal path As String) As Short()
        Dim b As Byte() = File.ReadAllBytes(path)
        Dim p As Integer = 12
        While Text.Encoding.ASCII.GetString(b, p, 4) <> "data"
            p += 8 + BitConverter.ToInt32(b, p + 4)
        End While
        Dim s(BitConverter.ToInt32(b, p + 4) \ 2 - 1) As Short
        Buffer.BlockCopy(b, p + 8, s, 0, s.Length * 2)
        Return s
    End Function
End Module
