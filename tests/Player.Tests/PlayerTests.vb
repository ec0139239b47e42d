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

    <Fact>
    Public Sub SettingsTakeANumberTypedOverTheSelectedOne()
        Dim f As New frmPlayer, s As New frmSettings
        s.Owner = f
        s.Show()
        Dim ud As NumericUpDown = s.Controls.Find("upBufferLength", True)(0)
        ' All of "500" selected, then 3, 0, 0 typed: each key the box lets through replaces the selection.
        Dim Edit As TextBox = ud.Controls.OfType(Of TextBox)().First()
        Edit.SelectAll()
        For Each c As Char In "300"
            Dim k As New KeyPressEventArgs(c)
            s.GetType().GetMethod("Updown_KeyPress", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(s, New Object() {ud, k})
            If Not k.Handled Then Edit.SelectedText = c
        Next
        CType(s.Controls.Find("btnOK", True)(0), Button).PerformClick()
        Assert.Equal(300, f.waveOutBufferLengthMS)
        f.Close()
    End Sub

    ''' <summary>Opens w for 44.1 kHz 16-bit mono, plays what Handler gives until EndOfMedia or Wait seconds pass; returns the position then, in ms.</summary>
    Private Shared Function PlayUntilEnd(ByVal w As waveOut, ByVal Count As Integer, ByVal Seconds As Single, ByVal Handler As waveOut.WaveCallbackEventHandler, ByVal Wait As Double) As Integer
        w.NUM_BUFFERS = Count : w.BUFFER_SECONDS = Seconds
        AddHandler w.WaveCallback, Handler
        Assert.Equal(0, w.Open(44100, 16, 1))
        w.Play()
        Dim Start As Date = Date.Now
        While Not w.EndOfMedia And Date.Now.Subtract(Start).TotalSeconds < Wait
            Threading.Thread.Sleep(5)
        End While
        PlayUntilEnd = w.GetWaveOutPosition()
        w.Close()
    End Function

    <Fact>
    Public Sub WaveOutPlaysWhatItsHandlerGivesOnceAndGoesOnAfterGaps()
        ' Half a block, then no more: the handler leaves the buffer alone, and half a block plays.
        Dim Given As Boolean = False
        Dim Pos As Integer = PlayUntilEnd(New waveOut, 1, 0.5F, Sub(ByRef Buffer() As Short, ByVal bytSize As Integer)
                                                                     If Not Given Then Buffer = New Short(bytSize \ 4 - 1) {} : Given = True
                                                                 End Sub, 3)
        Assert.InRange(Pos, 200, 375)

        ' Ten full blocks, with no data at the 3rd and 6th asks: every block is asked for and the end is seen.
        Dim n As Integer = 0
        Dim w As New waveOut
        PlayUntilEnd(w, 2, 0.05F, Sub(ByRef Buffer() As Short, ByVal bytSize As Integer)
                                      n += 1
                                      Buffer = If(n = 3 Or n = 6 Or n > 12, Nothing, New Short(bytSize \ 2 - 1) {})
                                  End Sub, 5)
        Assert.True(w.EndOfMedia)
        Assert.True(n > 12)
    End Sub
End Class
