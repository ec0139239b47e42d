Public Class PlayerTests
    ''' <summary>Adds Files, then runs the window's messages until it closes or Seconds pass; returns the track titles shown.</summary>
    Private Shared Function RunUntilClosed(ByVal f As frmPlayer, ByVal Files() As String, ByVal Seconds As Double) As List(Of String)
        Dim Titles As New List(Of String)
        AddHandler f.TextChanged, Sub() If f.Text <> "Player" Then Titles.Add(f.Text)
        f.Show()
        f.AddFiles(Files)
        Dim Start As Date = Date.Now
        While Not f.IsDisposed And Date.Now.Subtract(Start).TotalSeconds < Seconds
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Return Titles
    End Function

    <Fact>
    Public Sub PlaysTwoFilesInTurnAndClosesAfterTheLast()
        Dim a As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(6615))
        Dim b As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(6615))
        Dim f As New frmPlayer
        f.waveOutBufferCount = 2 : f.waveOutBufferLengthMS = 100
        f.ShutdownAfterAllTrackPlayed = True
        Dim Titles As List(Of String) = RunUntilClosed(f, New String() {a, b}, 10)
        Assert.True(f.IsDisposed)
        Assert.Equal(New String() {Path.GetFileName(a), Path.GetFileName(b)}, Titles.ToArray())
        File.Delete(a) : File.Delete(b)
    End Sub

    <Fact>
    Public Sub TitleDropsPiecesWhoseTagsAreEmpty()
        Dim a As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(4410))
        Call New TagInfoManager(a).WriteTagInfo(New TagInfoManager.TagInfo("Song", "", "Al", "", "", "", ""))
        Dim f As New frmPlayer
        f.TitleFormatString = "%TITLE%$ - %ARTIST%$$ (%ALBUM%)$"
        Assert.Equal("Song (Al)", RunUntilClosed(f, New String() {a}, 0)(0))
        f.Close()
        File.Delete(a)
    End Sub
End Class
