''' <summary>The built-in player on the waveOut path, polled as frmMain's timer polls it.</summary>
Public Class AudioPlayerTests
    ''' <summary>
    ''' The stopwatch starts just before PlayerPlay, so the elapsed time covers the whole playback.
    ''' An empty string from PlayerPlay means it started, and the tone has 44100 * seconds frames in
    ''' stereo at 44.1 kHz.
    ''' </summary>
    Private Shared Function Started(ByVal seconds As Double, Optional ByRef sw As Diagnostics.Stopwatch = Nothing) As AudioPlayerCore
        Dim p As New AudioPlayerCore
        p.FileOpen(TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(CInt(44100 * seconds), 2), 44100, 2))
        sw = Diagnostics.Stopwatch.StartNew()
        Assert.Equal("", p.PlayerPlay())
        Return p
    End Function

    <Fact>
    Public Sub PlaysAShortWaveToItsEnd()
        Dim sw As Diagnostics.Stopwatch = Nothing
        Dim p As AudioPlayerCore = Started(0.5, sw)
        Dim ended As Boolean = False, maxPos As Integer = 0
        AddHandler p.PlayedToLast, Sub() ended = True
        ' Polls every 100 ms and gives up after 3 s. The position counts only while the status is
        ' Playing, and for the 0.5 s file the 100 to 500 range reads it as milliseconds.
        Do While Not ended And sw.ElapsedMilliseconds < 3000
            Threading.Thread.Sleep(100)
            If p.GetStatus() = AudioPlayerCore.PlayerStatus.Playing Then maxPos = Math.Max(maxPos, p.Position)
        Loop
        Assert.True(ended)
        Assert.InRange(maxPos, 100, 500)
        ' The device plays at the file's rate: the end comes no sooner than its length.
        Assert.True(sw.ElapsedMilliseconds >= 450)
        p.Close()
        File.Delete(p.PlayerParam.AudioFilePath)
    End Sub

    <Fact>
    Public Sub PauseHoldsThePosition()
        Dim p As AudioPlayerCore = Started(3)
        Threading.Thread.Sleep(250)
        p.PlayerPause()
        ' This is read after about 250 ms of play. The later range of 150 to 600 allows for the
        ' delay before sound starts and for the sleep's slack.
        Dim held As Integer = p.Position
        Threading.Thread.Sleep(250)
        Assert.Equal(AudioPlayerCore.PlayerStatus.Paused, p.GetStatus())
        Assert.Equal(held, p.Position)
        Assert.InRange(held, 150, 600)
        ' A second PlayerPause resumes, so after 150 ms more the position must have moved past the
        ' held value.
        p.PlayerPause()
        Threading.Thread.Sleep(150)
        Assert.Equal(AudioPlayerCore.PlayerStatus.Playing, p.GetStatus())
        Assert.True(p.Position > held)
        p.Close()
        File.Delete(p.PlayerParam.AudioFilePath)
    End Sub

    <Fact>
    Public Sub PauseNearTheEndHoldsUntilResumed()
        Dim sw As Diagnostics.Stopwatch = Nothing
        Dim p As AudioPlayerCore = Started(0.5, sw)
        Dim ended As Boolean = False
        AddHandler p.PlayedToLast, Sub() ended = True
        Threading.Thread.Sleep(150)
        ' The whole file is decoded by now; the last buffers are still queued.
        p.PlayerPause()
        Threading.Thread.Sleep(200)
        Assert.Equal(AudioPlayerCore.PlayerStatus.Paused, p.GetStatus())
        Assert.False(ended)
        ' Resumed and polled at once, as the main window's pause button does.
        p.PlayerPause()
        Assert.Equal(AudioPlayerCore.PlayerStatus.Playing, p.GetStatus())
        Assert.False(ended)
        Do While Not ended And sw.ElapsedMilliseconds < 3000
            Threading.Thread.Sleep(50)
            p.GetStatus()
        Loop
        Assert.True(ended)
        ' 500 ms of sound plus the 200 ms pause make at least 700 ms; the assert keeps 50 ms of
        ' slack, at 650.
        Assert.True(sw.ElapsedMilliseconds >= 650)
        p.Close()
        File.Delete(p.PlayerParam.AudioFilePath)
    End Sub

    ''' <summary>
    ''' MMTIME is passed as three Integers, 12 bytes; only the return code is used.
    ''' </summary>
    Private Declare Function waveOutGetPosition Lib "winmm.dll" (ByVal hwo As IntPtr, ByVal mmtime() As Integer, ByVal size As Integer) As Integer

    <Fact>
    Public Sub PlayAgainAfterTheEndLeavesNoDeviceOpen()
        Dim sw As Diagnostics.Stopwatch = Nothing
        Dim p As AudioPlayerCore = Started(0.3, sw)
        Dim ended As Boolean = False, first As IntPtr
        AddHandler p.PlayedToLast, Sub() ended = True
        For run As Integer = 1 To 2
            Do While Not ended And sw.ElapsedMilliseconds < 3000
                Threading.Thread.Sleep(50)
                p.GetStatus()
            Loop
            Assert.True(ended)
            If run = 1 Then
                ' The first device handle is taken from the private field m_WaveOut after the
                ' first run ends, before PlayerPlay starts the second run.
                first = CType(GetType(AudioPlayerCore).GetField("m_WaveOut", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(p), IntPtr)
                Assert.Equal("", p.PlayerPlay())
            End If
            ' Resetting ended makes the second pass wait for its own end. The stopwatch is not
            ' restarted, so both runs share the 3 s limit.
            ended = False
        Next
        p.Close()
        ' The first run's device is closed too: its handle is no longer valid (MMSYSERR_INVALHANDLE).
        Assert.Equal(5, waveOutGetPosition(first, New Integer(2) {}, 12))
        File.Delete(p.PlayerParam.AudioFilePath)
    End Sub

    <Fact>
    Public Sub SeekWhileStoppedLeavesPlayWorking()
        Dim p As New AudioPlayerCore
        p.FileOpen(TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(44100, 2), 44100, 2))
        ' Seeking before any Play, and again after Close, must still leave PlayerPlay returning
        ' success.
        p.Position = 500
        Assert.Equal("", p.PlayerPlay())
        p.Close()
        p.Position = 500
        Assert.Equal("", p.PlayerPlay())
        Threading.Thread.Sleep(200)
        Assert.Equal(AudioPlayerCore.PlayerStatus.Playing, p.GetStatus())
        p.Close()
        File.Delete(p.PlayerParam.AudioFilePath)
    End Sub

    <Fact>
    Public Sub StatusPolledRightAfterPlayKeepsItPlaying()
        ' The main window asks the status at once after Play, and then once a second.
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(6400), 8000, 1)
        Dim first As New List(Of AudioPlayerCore.PlayerStatus), ended As Boolean = False
        For i As Integer = 1 To 10
            Dim p As New AudioPlayerCore
            p.FileOpen(wav)
            Dim sw As Diagnostics.Stopwatch = Diagnostics.Stopwatch.StartNew()
            AddHandler p.PlayedToLast, Sub() ended = True
            Assert.Equal("", p.PlayerPlay())
            first.Add(p.GetStatus())
            ' 6400 samples at 8 kHz mono last 0.8 s. Only the tenth player is polled, once a
            ' second, until its end or 3 s; the first nine are closed right after their first
            ' status read.
            Do While i = 10 And Not ended And sw.ElapsedMilliseconds < 3000
                Threading.Thread.Sleep(1000)
                p.GetStatus()
            Loop
            p.Close()
        Next
        ' Every one of the ten statuses read at once after Play must already be Playing.
        Assert.All(first, Sub(s) Assert.Equal(AudioPlayerCore.PlayerStatus.Playing, s))
        Assert.True(ended)
        File.Delete(wav)
    End Sub
End Class
