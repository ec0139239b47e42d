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

    Private Declare Function dup Lib "libc" (ByVal fd As Integer) As Integer
    Private Declare Function dup2 Lib "libc" (ByVal fd As Integer, ByVal fd2 As Integer) As Integer

    <Fact>
    Public Sub PlaysTwoFilesInTurnAndClosesAfterTheLastOrAsksForShutdown()
        Dim a As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(6615))
        Dim b As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(6615))
        Dim f As New frmPlayer
        f.waveOutBufferCount = 2 : f.waveOutBufferLengthMS = 100
        f.ShutdownAfterAllTrackPlayed = True
        Dim Titles As List(Of String) = RunUntilClosed(f, New String() {a, b}, 10)
        Assert.True(f.IsDisposed)
        Assert.Equal(New String() {Path.GetFileName(a), Path.GetFileName(b)}, Titles.ToArray())

        ' Once its minute has passed, the automatic shutdown asks the stand-ins (their requests go
        ' to standard error, caught here in a file) once, and the Player stays.
        Dim g As New frmPlayer
        g.AutoShutdownMinute = 1
        g.EnableSettings()
        Dim log As String = TestWav.TempPath(".log"), stderr As Integer = dup(2)
        Using fs As New FileStream(log, FileMode.Create)
            dup2(fs.SafeFileHandle.DangerousGetHandle().ToInt32(), 2)
            RunUntilClosed(g, New String() {a}, 65)
            dup2(stderr, 2)
        End Using
        Assert.False(g.IsDisposed)
        Assert.Single(Text.RegularExpressions.Regex.Matches(File.ReadAllText(log), "ExitWindowsEx\(flags 13:"))
        Assert.Contains("enable SeShutdownPrivilege", File.ReadAllText(log))
        g.Close()
        File.Delete(a) : File.Delete(b) : File.Delete(log)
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
