Partial Public Class frmPlayer

    ''' <summary>
    ''' Files given on the command line go into the list, and the first of them plays.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main(ByVal Args() As String)
        ' AddFiles runs before Application.Run, so with a playable argument the first track is
        ' already playing when the window appears.
        Dim fPlayer As New frmPlayer
        fPlayer.AddFiles(Args)
        Application.Run(fPlayer)
    End Sub

    '=====================================================
    ' frmSettings reads and writes these; EnableSettings applies them.
    '=====================================================
    Public TitleFormatString As String = "$[%ARTIST%] $$%TITLE%$"
    Public waveOutBufferCount As Integer = 6
    Public waveOutBufferLengthMS As Integer = 500
    ''' <summary>
    ''' Only EnableSettings reads this, so a new value counts from that call; 0 or less leaves
    ''' ShutdownTime at Date.MaxValue.
    ''' </summary>
    Public AutoShutdownMinute As Integer = 0
    ''' <summary>
    ''' Checked only when the last list entry ends by itself; it closes this form, not Windows.
    ''' </summary>
    Public ShutdownAfterAllTrackPlayed As Boolean = False
    Public SetPriorityHigher As Boolean = False

    ''' <summary>
    ''' Nothing whenever no track is open; StopTrack is where it is closed, and the handlers that
    ''' use it test it first.
    ''' </summary>
    Private Player As PlayerCore
    Private Paused As Boolean = False
    ''' <summary>
    ''' Stays -1 until a track opens and is kept through StopTrack, so Next after Stop moves on from
    ''' the last track played.
    ''' </summary>
    Private PlayingIndex As Integer = -1
    Private Files As New List(Of String)
    Private ShutdownTime As Date = Date.MaxValue

    Public Sub New()
        MyBase.New()

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Paths whose extension FilepathToAudioformat does not know are refused with a message. When
    ''' nothing is playing, the first added file starts.
    ''' </summary>
    Public Sub AddFiles(ByVal Paths() As String)
        Dim First As Integer = Files.Count
        For Each Path As String In Paths
            Try
                ' Called only for its exception; any exception at all marks the path unsupported.
                FilepathToAudioformat(Path)
            Catch
                MessageBox.Show(Me, "Unsupported file: " & Path, "Player", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                Continue For
            End Try
            Files.Add(Path)
            lstTracks.Items.Add(IO.Path.GetFileName(Path))
        Next
        ' Player is also Nothing after Stop, so adding files then starts the first new one; while
        ' a track plays, files are only appended.
        If Player Is Nothing And First < Files.Count Then PlayTrack(First)
    End Sub

    Private Sub PlayTrack(ByVal Index As Integer)
        ' The old track is closed before the new file is opened, so if opening fails nothing is
        ' left playing and Player stays Nothing.
        StopTrack()
        Try
            Player = New PlayerCore(Files(Index), waveOutBufferCount, waveOutBufferLengthMS)
        Catch ex As Exception
            Player = Nothing
            MessageBox.Show(Me, Files(Index) & ControlChars.CrLf & ex.Message, "Player", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End Try
        ' Reached only on success, so a file that fails to open leaves PlayingIndex and the
        ' selection as they were.
        PlayingIndex = Index
        lstTracks.SelectedIndex = Index
        Seeker.Maximum = Player.TimeLength
        Dim Title As String = FormatToString(TitleFormatString, New TagInfoManager(Files(Index)).ReadTagInfo())
        ' With no usable tags every $ piece of the default format drops, the result is empty and
        ' the file name is shown instead.
        If Title.Trim() = "" Then Title = IO.Path.GetFileName(Files(Index))
        Me.Text = Title
        Player.Play()
    End Sub

    Private Sub StopTrack()
        If Player Is Nothing Then Exit Sub
        Player.Close()
        Player = Nothing
        Paused = False
        Seeker.Maximum = 0
        lblTime.Text = ConvertMSEC(0) & " / " & ConvertMSEC(0)
        Me.Text = "Player"
    End Sub

    ''' <summary>
    ''' Pieces are the "$…$" parts and the plain text between them, as in AudioEncoder's
    ''' FormatToString: a piece whose tokens all come out empty is dropped whole, and the "$"
    ''' marks go. With Title "Song" and no Artist, "$[%ARTIST%] $$%TITLE%$" gives "Song".
    ''' </summary>
    Private Function FormatToString(ByVal FormatString As String, ByVal Tag As TagInfoManager.TagInfo) As String
        Dim Result As String = ""
        ' The capturing group makes Split keep the $ pieces: the default format splits into "",
        ' "$[%ARTIST%] $", "", "$%TITLE%$", "". A "$" with no closing one runs to the end of the
        ' string.
        For Each Piece As String In Regex.Split(FormatString, "(\$[^$]*\$?)")
            Dim Replaced As String = ReplaceTags(Piece, Tag)
            ' A piece without tokens is unchanged and always kept; a piece with tokens is dropped
            ' when it reads exactly as it would for a blank TagInfo.
            If Replaced <> Piece And Replaced = ReplaceTags(Piece, New TagInfoManager.TagInfo) Then Replaced = ""
            ' Every "$" goes, including any that came from a tag value.
            Result &= Replaced.Replace("$", "")
        Next
        Return Result
    End Function

    Private Function ReplaceTags(ByVal Text As String, ByVal Tag As TagInfoManager.TagInfo) As String
        ' Tokens are matched exactly and in this order, so a tag value holding a later token, such
        ' as a Title of "%ARTIST%", is itself replaced; unknown tokens stay as text.
        Return Text.Replace("%TITLE%", Tag.Title).Replace("%ARTIST%", Tag.Artist).Replace("%ALBUM%", Tag.Album).Replace("%GENRE%", Tag.Genre).Replace("%TRACKNO%", Tag.TrackNo).Replace("%YEAR%", Tag.Year).Replace("%COMMENT%", Tag.Comment)
    End Function

    Private Function ConvertMSEC(ByVal Msec As Integer) As String
        ' Integer division with no hour field: 125000 ms gives "02:05" and 3600000 ms gives
        ' "60:00".
        Return (Msec \ 60000).ToString("00") & ":" & ((Msec \ 1000) Mod 60).ToString("00")
    End Function

    ''' <summary>
    ''' Called by frmSettings after it has set the fields above and TopMost.
    ''' </summary>
    Public Sub EnableSettings()
        Try
            ' A refused priority change is only written to the console; the other settings still
            ' apply.
            Process.GetCurrentProcess().PriorityClass = IIf(SetPriorityHigher, ProcessPriorityClass.High, ProcessPriorityClass.Normal)
        Catch ex As Exception
            Console.WriteLine(ex.Message)
        End Try
        ' Only the open PlayerCore needs this; later tracks get the values through the
        ' constructor.
        If Not Player Is Nothing Then Player.SetBufferSetting(waveOutBufferCount, waveOutBufferLengthMS)
        ' Counted from now; 0 never shuts down.
        If AutoShutdownMinute > 0 Then
            ' For example 30 at 21:00 gives 21:30; calling EnableSettings again restarts the
            ' count.
            ShutdownTime = Date.Now.AddMinutes(AutoShutdownMinute)
        Else
            ShutdownTime = Date.MaxValue
        End If
    End Sub

    Private Sub tmrPlayer_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles tmrPlayer.Tick
        If Date.Now >= ShutdownTime Then
            ' Cleared before the call so the shutdown is requested once even though the timer
            ' keeps ticking.
            ShutdownTime = Date.MaxValue
            WindowsShutDown()
        End If
        If Player Is Nothing Then Exit Sub
        If Player.EndOfMedia Then
            ' At the end of a track the list advances without wrapping, unlike btnNext; past the
            ' last entry playback stops.
            If PlayingIndex + 1 < Files.Count Then
                PlayTrack(PlayingIndex + 1)
            Else
                StopTrack()
                ' Closing the main form ends Application.Run; FormClosed then calls StopTrack,
                ' which returns at once.
                If ShutdownAfterAllTrackPlayed Then Me.Close()
            End If
            Exit Sub
        End If
        ' The seeker is left alone while its button is dragged.
        If Not Seeker.IsSeeking Then Seeker.Value = Player.GetPosition()
        lblTime.Text = ConvertMSEC(Player.GetPosition()) & " / " & ConvertMSEC(Player.TimeLength)
    End Sub

    ''' <summary>
    ''' Seek resets the output, so playing starts again from the new position.
    ''' </summary>
    Private Sub Seeker_Seeked(ByVal sender As Object, ByVal NewValue As Integer) Handles Seeker.Seeked
        If Player Is Nothing Then Exit Sub
        Player.Seek(NewValue)
        Player.Play()
        ' Pausing right after Play keeps a paused track paused at the new position.
        If Paused Then Player.Pause()
    End Sub

    Private Sub btnOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOpen.Click
        If dlgOpen.ShowDialog(Me) = DialogResult.OK Then AddFiles(dlgOpen.FileNames)
    End Sub

    Private Sub btnPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPlay.Click, lstTracks.DoubleClick
        ' Only the button resumes a paused track; a double-click on the list always starts the
        ' chosen entry anew.
        If Paused And sender Is btnPlay Then
            btnPause_Click(sender, e)
        ElseIf Files.Count > 0 Then
            PlayTrack(Math.Max(lstTracks.SelectedIndex, 0))
        End If
    End Sub

    Private Sub btnPause_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnPause.Click
        If Player Is Nothing Then Exit Sub
        If Paused Then
            Player.ResumePlaying()
        Else
            Player.Pause()
        End If
        Paused = Not Paused
    End Sub

    Private Sub btnStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnStop.Click
        StopTrack()
    End Sub

    Private Sub btnNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnNext.Click
        ' Wraps from the last entry to the first; with PlayingIndex still -1 it starts at 0.
        If Files.Count > 0 Then PlayTrack((PlayingIndex + 1) Mod Files.Count)
    End Sub

    Private Sub btnSettings_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSettings.Click
        Dim fSettings As New frmSettings
        fSettings.Owner = Me
        fSettings.ShowDialog(Me)
        ' A form shown with ShowDialog is not disposed on closing, so it is disposed here.
        fSettings.Dispose()
    End Sub

    '=====================================================
    ' Shutting Windows down needs SeShutdownPrivilege enabled on this process's token first, as in
    ' AudioEncoder's frmMain.WindowsShutDown.
    '=====================================================
    Private Structure tagLUID
        Dim LowPart As Integer
        Dim HighPart As Integer
    End Structure

    Private Structure LUID_AND_ATTRIBUTES
        Dim Luid As tagLUID
        Dim Attributes As Integer
    End Structure

    Private Structure TOKEN_PRIVILEGES
        Dim PrivilegeCount As Integer
        Dim Privileges As LUID_AND_ATTRIBUTES
    End Structure

    Private Declare Function ExitWindowsEx Lib "user32.dll" (ByVal uFlags As Integer, ByVal dwReserved As Integer) As Integer
    Private Declare Function GetCurrentProcess Lib "kernel32.dll" () As Integer
    Private Declare Function OpenProcessToken Lib "advapi32.dll" (ByVal ProcessHandle As Integer, ByVal DesiredAccess As Integer, ByRef TokenHandle As Integer) As Integer
    Private Declare Function AdjustTokenPrivileges Lib "advapi32.dll" (ByVal TokenHandle As Integer, ByVal DisableAllPrivileges As Integer, ByRef NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Integer, ByRef PreviousState As TOKEN_PRIVILEGES, ByRef ReturnLength As Integer) As Integer
    Private Declare Function LookupPrivilegeValue Lib "advapi32.dll" Alias "LookupPrivilegeValueA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As tagLUID) As Integer

    ''' <summary>
    ''' EWX_SHUTDOWN Or EWX_FORCE Or EWX_POWEROFF (13), as AudioEncoder asks after a conversion.
    ''' </summary>
    Private Sub WindowsShutDown()
        Dim token, RetLen As Integer
        ' 40 is TOKEN_ADJUST_PRIVILEGES (0x20) Or TOKEN_QUERY (0x8).
        OpenProcessToken(GetCurrentProcess(), 40, token)
        Dim tp, tpPrev As TOKEN_PRIVILEGES
        LookupPrivilegeValue(Nothing, "SeShutdownPrivilege", tp.Privileges.Luid)
        tp.PrivilegeCount = 1
        ' 2 is SE_PRIVILEGE_ENABLED.
        tp.Privileges.Attributes = 2
        AdjustTokenPrivileges(token, 0, tp, Len(tpPrev), tpPrev, RetLen)
        ExitWindowsEx(13, 0)
    End Sub

    Private Sub frmPlayer_FormClosed(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' Stops the open track so its output is closed when the window goes.
        StopTrack()
    End Sub

End Class
