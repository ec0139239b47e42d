' Plays the list's entries one at a time through an AudioPlayerCore held in AudioPlayer, tracking
' the current row in m_AudioPlayerPlayingIndex. Play resumes a paused player or starts the
' selected row, Next advances with wrap-around, and the PlayedToLast event calls Next, so playback
' keeps running through the list. The seek and volume sliders drive the live player. The
' structures below are Win32 interop layouts plus InfoStatus, a pair of parallel string arrays.
Option Explicit On
Option Strict Off

Imports System.IO

Imports Microsoft.Win32
Imports kzDecoderCore

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

    Private Sub PlayerPlay(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlayerPlay.Click, mnuPlayerPlay.Click, chPlayerPlay.Click
        If lvwList.Items.Count > 0 Then
            If AudioPlayer IsNot Nothing Then
                ' A paused player is handed to PlayerPause and kept, so its position survives. Any
                ' other state disposes it and starts the track again.
                If AudioPlayer.GetStatus = AudioPlayerCore.PlayerStatus.Paused Then
                    AudioPlayer.PlayerPause()
                    Exit Sub
                Else
                    AudioPlayer.Close()
                    AudioPlayer = Nothing
                End If
            End If

            If Me.lvwList.SelectedItems.Count = 0 Then
                ' GetItemAt(5, 2) picks the row under the list's top-left corner. With no row
                ' there it yields Nothing, the property set throws, and the first row is used
                ' instead.
                Try
                    Me.lvwList.GetItemAt(5, 2).Selected = True
                Catch
                    Me.lvwList.Items(0).Selected = True
                End Try
            End If
            AudioPlayer = New AudioPlayerCore
            m_AudioPlayerPlayingIndex = lvwList.SelectedItems(0).Index
            AudioPlayer.FileOpen(lvwList.SelectedItems(0).SubItems(ListSubItem_InputFile).Text)
            ' Six spaces are appended to the stored title text.
            m_PlayerPlayingTitle = lvwList.Items(m_AudioPlayerPlayingIndex).SubItems(ListSubItem_FileTitle).Text & "      "
            AudioPlayer.PlayerPlay()
            AudioPlayer.Volume = csVolume.Value
            m_AudioPlayerPlayingIndex = lvwList.SelectedItems(0).Index

            '再生中の行を選択
            mnuItemUnselAll_Click(sender, e)
            lvwList.Items(m_AudioPlayerPlayingIndex).Selected = True
            lvwList.Items(m_AudioPlayerPlayingIndex).EnsureVisible()
            PlayerTimer_Elapsed()

        End If

    End Sub

    Private Sub PlayerNext(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPlayerNext.Click, mnuPlayerNext.Click
        If lvwList.Items.Count > 0 Then
            If AudioPlayer IsNot Nothing Then
                AudioPlayer.Close()
                AudioPlayer = Nothing
            End If

            ' The row after the last playing one is played, whatever is selected. With 3 rows,
            ' index 2 becomes 3, which wraps to 0. An index below -1 wraps to the last row.
            m_AudioPlayerPlayingIndex += 1
            If m_AudioPlayerPlayingIndex < 0 Then
                m_AudioPlayerPlayingIndex = lvwList.Items.Count - 1
            End If
            If m_AudioPlayerPlayingIndex >= lvwList.Items.Count Then
                m_AudioPlayerPlayingIndex = 0
            End If

            AudioPlayer = New AudioPlayerCore
            AudioPlayer.FileOpen(lvwList.Items(m_AudioPlayerPlayingIndex).SubItems(ListSubItem_InputFile).Text)
            m_PlayerPlayingTitle = lvwList.Items(m_AudioPlayerPlayingIndex).SubItems(ListSubItem_FileTitle).Text & "      "
            AudioPlayer.PlayerPlay()
            AudioPlayer.Volume = csVolume.Value

            '再生中の行を選択
            mnuItemUnselAll_Click(sender, e)
            lvwList.Items(m_AudioPlayerPlayingIndex).Selected = True
            lvwList.Items(m_AudioPlayerPlayingIndex).EnsureVisible()
            PlayerTimer_Elapsed()

        End If

    End Sub

    ''' <summary>
    ''' Because the end of each track starts the next row, playback loops through the list without
    ''' stopping.
    ''' </summary>
    Private Sub AudioPlayer_PlayedToLast() Handles AudioPlayer.PlayedToLast
        PlayerNext(Nothing, Nothing)
    End Sub

    Private Sub csSeeker_ValueChanged() Handles csSeeker.ValueChanged
        If AudioPlayer IsNot Nothing Then
            ' Seeking happens only on ValueChanged. ValueChanging below just refreshes the time
            ' label, so the player does not seek during a slider change.
            AudioPlayer.Position = csSeeker.Value
            Me.lblPlayingTime.Text = ConvertMSEC(csSeeker.Value) & " / " & ConvertMSEC(AudioPlayer.Length)
        End If
    End Sub

    Private Sub csSeeker_ValueChanging() Handles csSeeker.ValueChanging
        If AudioPlayer IsNot Nothing Then
            Me.lblPlayingTime.Text = ConvertMSEC(csSeeker.Value) & " / " & ConvertMSEC(AudioPlayer.Length)
        End If
    End Sub

    Private Sub csVolume_ValueChanging() Handles csVolume.ValueChanging
        If AudioPlayer IsNot Nothing Then
            Try
                ' Any error from setting the volume is ignored so that moving the slider never
                ' throws.
                AudioPlayer.Volume = csVolume.Value
            Catch
            End Try
        End If
    End Sub

    Private Sub csVolume_ValueChanged() Handles csVolume.ValueChanged
        csVolume_ValueChanging()
    End Sub



    '--------------------------------- Dialog ---------------------------------

    Public Structure BROWSEINFO
        ''' <summary>
        ''' Field order follows the Win32 BROWSEINFO layout, with handles and pointers held as
        ''' 32-bit Integers.
        ''' </summary>
        Dim hwndOwner As Integer
        Dim pidlRoot As Integer
        Dim pszDisplayName As String
        Dim lpszTitle As String
        Dim ulFlags As Integer
        Dim lpfn As Integer
        Dim lParam As Integer
        Dim iImage As Integer
    End Structure

    '--------------------------------- Dialog ---------------------------------


    '----------------------------- File Operation -----------------------------

    Public Structure SHFILEOPSTRUCT
        Dim hwnd As Integer
        Dim wFunc As Integer
        Dim pFrom As String
        Dim pTo As String
        ''' <summary>
        ''' Short matches the 16-bit flags field of the Win32 structure, and keeps the following
        ''' fields at their expected offsets.
        ''' </summary>
        Dim fFlags As Short
        Dim fAnyOperationsAborted As Integer
        Dim hNameMappings As Integer
        Dim lpszProgressTitle As String
    End Structure


    '----------------------------- File Operation -----------------------------


    '--------------------------- ShutDown, Exit Win ---------------------------

    Public Structure tagLUID
        Dim LowPart As Integer
        Dim HighPart As Integer
    End Structure

    Public Structure LUID_AND_ATTRIBUTES
        Dim Luid As tagLUID
        Dim Attributes As Integer
    End Structure

    Public Structure TOKEN_PRIVILEGES
        Dim PrivilegeCount As Integer
        ''' <summary>
        ''' Only a single privilege entry fits, so PrivilegeCount can describe at most one.
        ''' </summary>
        Dim Privileges As LUID_AND_ATTRIBUTES
    End Structure

    '--------------------------- ShutDown, Exit Win ---------------------------



    Structure InfoStatus
        Public Title() As String
        Public Value() As String

        Public Sub New(ByVal ArrayLength As Integer)
            ' ReDim takes an upper bound, so New InfoStatus(3) gives Title and Value four slots
            ' each, indices 0 to 3, meant to be used in pairs.
            ReDim Title(ArrayLength)
            ReDim Value(ArrayLength)
        End Sub
    End Structure

End Class
