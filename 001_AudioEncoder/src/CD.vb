' Lists the audio tracks of a CD through the kzAkRip_* functions and passes the chosen tracks to
' the owning form, together with tag data taken from this form's text boxes. On load it reads the
' drive list and fills DriveList. Selecting a drive opens that drive, reads the disc ID and the
' track lengths, and closes it again. p_handle is the drive handle shared by those steps and by
' Closing. Toolbar buttons reload the disc, add checked or all tracks, fill titles from CDDB, or
' close the form.
Imports System.Runtime.InteropServices

Public Class CD

    Dim FOwner As Form
    ''' <summary>
    ''' FormOwner is kept so the add buttons can cast it to frmMain; with any other owner each add
    ''' shows the cast error in a message box.
    ''' </summary>
    Public Sub New(ByRef FormOwner As Form)
        MyBase.New()

        FOwner = FormOwner

        'この呼び出しは Windows フォーム デザイナで必要です。
        InitializeComponent()

        ' The language file gives the font size in pixels; CInt throws here when that size is not
        ' numeric.
        If LangReaderRead("Design.FontName") <> "" Then
            Me.Font = New System.Drawing.Font(LangReaderRead("Design.FontName"), CInt(LangReaderRead("Design.FontSize")), System.Drawing.GraphicsUnit.Pixel)

        End If
        SetLangText(Me)

        ' The year defaults to the current year and is parsed with CShort when tracks are added.
        txtYear.Text = Now.Year
        ' Column order is relied on: column 1 holds the track number read back through
        ' SubItems(1), and column 2 holds the length.
        TrackList.Columns.Add(LangReaderRead("CD.TrackTitle"), 300, HorizontalAlignment.Left)
        TrackList.Columns.Add(LangReaderRead("CD.TraclNum"), 36, HorizontalAlignment.Right)
        TrackList.Columns.Add(LangReaderRead("CD.TrackLength"), 60, HorizontalAlignment.Right)

    End Sub


    ''' <summary>
    ''' Zero means no drive is open; both places that close the drive check for zero first.
    ''' </summary>
    Dim p_handle As IntPtr = IntPtr.Zero
    ''' <summary>
    ''' Holds the hex disc ID of the last drive that was opened successfully.
    ''' </summary>
    Dim p_DiskID$ = ""

    Private Sub CD_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        'リスト
        cbGenre.Items.AddRange(GenreList.GetGenreArray)
        ' This assumes GetGenreArray returns at least one entry.
        cbGenre.SelectedIndex = 0

        ' Lays out the list and drive controls once before the first resize event.
        CD_Resize(Nothing, Nothing)

        'CDドライブを検索
        Dim cdlist() As String
        Dim result As Integer
        Dim length As Integer
        Dim pNameList As IntPtr
        Dim buffer As String
        Dim buffer2() As Byte
        Try
            ' デバイスリストを取得
            result = kzAkRip_GetCDList(pNameList, length)

            ' デバイスリストを表示
            If result = 0 Then
                ' The library reports the list size in bytes, and the buffer takes exactly that
                ' many bytes.
                ReDim buffer2(length - 1)
                Marshal.Copy(pNameList, buffer2, 0, buffer2.Length)
                ' Cut the copied bytes at the first NUL, or keep them all when there is none.
                length = Array.IndexOf(buffer2, CByte(0)) '長さを再定義
                If length < 0 Then length = buffer2.Length
                ' Drops the NUL and the byte just before it, so the string ends one character
                ' short of the NUL (or of the copied bytes); an empty list stays empty and is
                ' reported as no drive.
                ReDim Preserve buffer2(Math.Max(length, 1) - 2) '長さを再定義
                buffer = System.Text.Encoding.Default.GetString(buffer2)
                ' Drive names in the list are separated by '%'.
                cdlist = buffer.Split("%")
                Console.WriteLine(buffer)
            End If

            ' ドライブがみつかんない
            If result <> 0 Or length < 3 Then
                ' A failed call, or a trimmed list shorter than three bytes, counts as no drive.
                MessageBox.Show(LangReaderRead("Err.NotFoundCDDrive"))
                Me.Close()
                ' The timer repeats the close from its Tick handler after Load has returned.
                Timer1.Enabled = True 'Timer1.Tickで、退避
                Exit Sub
            End If

            For Each buffer In cdlist
                DriveList.Items.Add(buffer)
            Next
            ' Setting the index raises SelectedIndexChanged, which reads the tracks of the first
            ' drive.
            DriveList.SelectedIndex = 0

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    Private Sub CD_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        'とりあえず閉じてみる
        Try
            ' Errors are swallowed so a failing close never stops the form from closing.
            If Not (p_handle.Equals(IntPtr.Zero)) Then
                kzAkRip_CloseCD(p_handle)
            End If
        Catch
        End Try
    End Sub

    Private Sub CD_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize

        ' Update the controls when the form is resized!
        Try
            ' The list spans the width minus 5 px on each side and leaves 30 px below for the
            ' drive row; errors at very small sizes are ignored.
            TrackList.Bounds = _
                New Rectangle(5, TrackList.Top, _
                ClientSize.Width - 10, ClientSize.Height - _
                 TrackList.Top - 30)

            lblDrive.Location = New Point(5, TrackList.Top + TrackList.Height + 5 + 4)
            ' The combo sits 4 px above the label's top so the two line up, and it fills the rest
            ' of the width.
            DriveList.Bounds = New Rectangle(lblDrive.Left + lblDrive.Width, lblDrive.Top - 4, ClientSize.Width - lblDrive.Left - lblDrive.Width - 5, DriveList.Height)
        Catch
        End Try
    End Sub

    'ドライブからトラック取得
    Private Sub DriveList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DriveList.SelectedIndexChanged
        '直前のCD開放！
        If Not (p_handle.Equals(IntPtr.Zero)) Then
            kzAkRip_CloseCD(p_handle)
        End If
        TrackList.Items.Clear()

        Try
            '再生用の場合は、AKLIB_VERIFY_LEVEL_NOTHING 
            '他モードは　AKLIB_VERIFY_LEVEL_PATIAL
            '正確なモードは　AKLIB_VERIFY_LEVEL_FULL 
            Dim d As Integer = kzAkRip_OpenCD(p_handle, DriveList.SelectedIndex, 10, 0)

            If d <> 0 Then
                MessageBox.Show(LangReaderRead("Err.CannotOpenCDDrive"))
                Exit Sub
            End If

            Dim diskID(3) As Byte
            ' The four ID bytes are passed by reference and filled in by the library.
            kzAkRip_GetDiskID(p_handle, diskID(0), diskID(1), diskID(2), diskID(3))
            ' The four ID bytes are read in host byte order, e.g. 01 02 03 04 on x86 gives
            ' "04030201" (hex, padded to the 8 digits of a disc ID).
            p_DiskID = BitConverter.ToUInt32(diskID, 0).ToString("X8")

            Dim c As Integer = kzAkRip_GetTrackNum(p_handle)
            If c > 0 Then
                Dim i As Integer
                Dim item As ListViewItem
                Dim time1, time2 As Integer
                For i = 1 To c
                    item = New ListViewItem("Track" & i)
                    item.SubItems.Add(i)
                    ' Length is the difference between the start address of this track and the one
                    ' before, in sectors at 75 per second; for example, 13500 sectors gives 180 s,
                    ' shown as "3:00".
                    time2 = (kzAkRip_GetTrackAdrs(p_handle, i) - kzAkRip_GetTrackAdrs(p_handle, i - 1)) \ 75
                    time1 = time2 \ 60
                    time2 = time2 Mod 60
                    item.SubItems.Add(time1 & ":" & time2.ToString.PadLeft(2, "0"))
                    TrackList.Items.Add(item)
                Next i
            Else
                MessageBox.Show(LangReaderRead("Err.NotFoundAudioTrack"))
                Exit Sub
            End If

            ' The drive is closed once the list is built, so it is not held while the form stays
            ' open.
            kzAkRip_CloseCD(p_handle)
        Catch
            MessageBox.Show(LangReaderRead("Err.CannotOpenCDDrive"))
        End Try


    End Sub

    Private Sub TBar_ButtonClick(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TBar.ButtonClick
        ' Cases are button positions in the toolbar; any other position does nothing.
        Select Case TBar.Buttons.IndexOf(e.Button)
            Case 3 'CD情報を再取得
                DriveList_SelectedIndexChanged(Nothing, Nothing)
            Case 0 'Selected Item Add
                If TrackList.Items.Count > 0 Then
                    Dim item As ListViewItem

                    For Each item In TrackList.Items
                        If item.Checked Then

                            ' Each checked row gets its own TagInfo built from the shared album
                            ' fields.
                            Dim taginfo As New elveVan.TagInfoManager.TagInfo
                            With taginfo
                                .Artist = txtArtist.Text
                                .Album = txtAlbum.Text
                                .Genre = cbGenre.Text
                                Try
                                    ' TrackNo and Year share one Try, so a track number CByte
                                    ' cannot convert also leaves Year unset.
                                    .TrackNo = CByte(item.SubItems(1).Text)
                                    .Year = CShort(txtYear.Text)
                                Catch
                                End Try
                                .Title = item.Text
                            End With

                            Try
                                ' The path is built from the drive index and the track number, for
                                ' example drive 0 and track 3 give "CD0:" & PathSepString &
                                ' "Track3.cda".
                                CType(FOwner, frmMain).AddListItemFromOther(item.Text, "", "CD" & DriveList.SelectedIndex & ":" & PathSepString & "Track" & item.SubItems(1).Text & ".cda", taginfo)
                            Catch ex As Exception
                                MessageBox.Show(ex.Message)
                            End Try
                        End If
                    Next
                End If
                ' The form closes after this button even when no row was checked.
                Me.Close()
            ' Same as the checked case, except every row is added regardless of its check box.
            Case 1 'All Add
                If TrackList.Items.Count > 0 Then
                    Dim item As ListViewItem

                    For Each item In TrackList.Items

                        Dim taginfo As New elveVan.TagInfoManager.TagInfo
                        With taginfo
                            .Artist = txtArtist.Text
                            .Album = txtAlbum.Text
                            .Genre = cbGenre.Text
                            Try
                                .TrackNo = CByte(item.SubItems(1).Text)
                                .Year = CShort(txtYear.Text)
                            Catch
                            End Try
                            .Title = item.Text
                        End With

                        Try
                            CType(FOwner, frmMain).AddListItemFromOther(item.Text, "", "CD" & DriveList.SelectedIndex & ":" & PathSepString & "Track" & item.SubItems(1).Text & ".cda", taginfo)
                        Catch ex As Exception
                            MessageBox.Show(ex.Message)
                        End Try

                    Next
                End If
                Me.Close()
            Case 5   'CDDB
                'CDDBから取得する
                Dim cdinfo As CDDBClass.CDDetailedInfo

                ' The user name is passed with both ASCII and full-width spaces removed.
                Dim d As CDDBDialog = New CDDBDialog(DriveList.SelectedIndex, Environment.UserName.Replace(" ", "").Replace("　", ""))

                Try
                    ' No means the lookup failed; any other result goes on to read the dialog's
                    ' data.
                    If d.ShowDialog() = [DialogResult].No Then
                        d.Dispose()
                        MessageBox.Show(LangReaderRead("Err.CDDB"))
                        Exit Sub
                    End If

                    ' A dialog disconnected before its client was made leaves cdinfo empty.
                    If Not d.p_CDDB Is Nothing Then cdinfo = d.p_CDDB.CDInfo
                    Dim i As Integer

                    ' Album, artist and titles are copied only when the lookup returned track
                    ' titles.
                    If Not cdinfo.TrackTitles Is Nothing Then
                        txtAlbum.Text = cdinfo.DiscTitle
                        txtArtist.Text = cdinfo.DiscAuther
                        ' Titles are matched to list rows by position; titles past the last row
                        ' are dropped.
                        For i = 0 To Math.Min(cdinfo.TrackTitles.Length, TrackList.Items.Count) - 1
                            TrackList.Items. _
                            Item(i).Text = cdinfo.TrackTitles(i)
                        Next i
                        cdinfo = New CDDBClass.CDDetailedInfo

                    End If
                Finally
                    ' Finally disposes the dialog on every path, including when an exception is
                    ' thrown.
                    d.Dispose()
                    d = Nothing
                End Try
            Case 7 'Close
                Me.Close()
        End Select
    End Sub


    ''' <summary>
    ''' Timer1 is enabled only when no drive is found, and each tick closes the form.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Me.Close()
    End Sub
End Class
