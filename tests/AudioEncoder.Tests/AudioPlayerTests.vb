''' <summary>The built-in player on the waveOut path, polled as frmMain's timer polls it.</summary>
Public Class AudioPlayerTests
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
        Dim held As Integer = p.Position
        Threading.Thread.Sleep(250)
        Assert.Equal(AudioPlayerCore.PlayerStatus.Paused, p.GetStatus())
        Assert.Equal(held, p.Position)
        Assert.InRange(held, 150, 600)
        p.PlayerPause()
        Threading.Thread.Sleep(150)
        Assert.Equal(AudioPlayerCore.PlayerStatus.Playing, p.GetStatus())
        Assert.True(p.Position > held)
        p.Close()
        File.Delete(p.PlayerParam.AudioFilePath)
    End Sub
End Class
