' Handles the main window's events for a list of audio files to convert, with a small player and
' an info panel. The list view lvwList is the central record: each row's subitems hold the input
' path, output format, tag fields, output folder and status. The edit boxes show the selected row
' and write their changes back through ChangeSelectedListItemSubText. Files reach the list from
' dialogs, folder scans, drag and drop and encode lists, and encoding walks the rows through
' AudioConv. While AudioConv is not Nothing a run is treated as under way, so each run must set it
' back to Nothing when it ends. A timer refreshes the info panel and the player display.
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Text


Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Event"
    Private Sub AudioFormatSetting1_OnChange() Handles AudioFormatSetting1.OnChange
        ' Passes the control's current format string to ChangeSelectedListItemSubText for the
        ' output-format column.
        ChangeSelectedListItemSubText(ListSubItem_OutFormat, AudioFormatSetting1.GetFormatString())
    End Sub

    Private Sub mnuOpenFile_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenFile.Click, chFileOpen.Click
        Dim dlg As New OpenFileDialog()
        ' With a SupportFileExt of "wav mp3", Split and Join give "wav;*.mp3", so the filter
        ' becomes "(*.wav;*.mp3)|*.wav;*.mp3".
        Dim strExt As String = Join(SupportFileExt.Split(" "c), ";*.")
        dlg.Filter = LangReaderRead("Msg.AllSupportedExt") & "(*." & strExt & ")|*." & strExt
        dlg.Multiselect = True

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            OpenFileNames(dlg.FileNames)
            Return
        End If
    End Sub

    Private Sub chkNormalize_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkNormalize.CheckedChanged
        udNormalize.Enabled = chkNormalize.Checked
        Effect_Change()
    End Sub

    Private Sub TextBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtFileName.TextChanged, txtFolder.TextChanged, txtTitle.TextChanged, txtComment.TextChanged, txtArtist.TextChanged, txtAlbum.TextChanged, txtTrackNum.TextChanged, txtYear.TextChanged
        ' The box's Tag goes where other calls pass a ListSubItem_ column, so each box's Tag picks
        ' the column it writes.
        ChangeSelectedListItemSubText(DirectCast(sender, TextBox).Tag, DirectCast(sender, TextBox).Text)
    End Sub

    Private Sub lvwList_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwList.SelectedIndexChanged
        ' Filling the boxes below raises TextChanged, which calls ChangeSelectedListItemSubText.
        ' bChangeSubItem stays False for the whole refill and is set back to True at Final.
        bChangeSubItem = False
        If lvwList.SelectedItems.Count = 0 Then
            txtAlbum.Text = ""
            txtArtist.Text = ""
            txtComment.Text = ""
            txtFileName.Text = ""
            txtFolder.Text = ""
            txtTitle.Text = ""
            cbGenre.Text = ""
            txtYear.Text = ""
            txtTrackNum.Text = ""

            Effect_Set(Nothing)
            ' With nothing selected, the format control is reset to the stored default rather than
            ' left on the last row's format.
            AudioFormatSetting1.SetFormatString(AudioFormatSetting1.ReadSettingForDefault())
            GoTo Final
        End If

        ' Only a single selection fills the boxes. Several selected rows blank them and disable
        ' the file-name box, because one file name cannot stand for many rows.
        If lvwList.SelectedItems.Count = 1 Then
            txtFileName.Enabled = True
            '1つの時は為になる
            With lvwList.SelectedItems.Item(0)
                AudioFormatSetting1.SetFormatString(.SubItems(ListSubItem_OutFormat).Text)
                txtAlbum.Text = .SubItems(ListSubItem_Album).Text
                txtArtist.Text = .SubItems(ListSubItem_Artist).Text
                txtComment.Text = .SubItems(ListSubItem_Comment).Text
                txtFileName.Text = .SubItems(ListSubItem_FileTitle).Text
                txtFolder.Text = .SubItems(ListSubItem_OutputFolder).Text
                txtTitle.Text = .SubItems(ListSubItem_Title).Text
                cbGenre.Text = .SubItems(ListSubItem_Genre).Text
                txtYear.Text = .SubItems(ListSubItem_Year).Text
                txtTrackNum.Text = .SubItems(ListSubItem_TrackNum).Text
                '-------エフェクト
                Effect_Set(lvwList.SelectedItems.Item(0))
            End With
            GoTo Final
        End If

        ''複数の時はカス
        txtFileName.Enabled = False
        txtAlbum.Text = ""
        txtArtist.Text = ""
        txtComment.Text = ""
        txtFileName.Text = ""
        txtFolder.Text = ""
        txtTitle.Text = ""
        cbGenre.Text = ""
        txtYear.Text = ""
        txtTrackNum.Text = ""
        '-------エフェクト
        Effect_Set(Nothing)

Final:
        ' Every branch ends here, so the flag is restored and the selected count in the info panel
        ' is refreshed on every change of selection.
        bChangeSubItem = True
        RefreshInfoData()
    End Sub

    Private Sub lvwList_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles lvwList.KeyDown
        ' Delete works only with no modifier held, and it shares the menu handler. The sender is
        ' the list itself, so the focus check in that handler still passes.
        If e.Alt = False And e.Control = False And e.Shift = False Then
            If e.KeyCode = Keys.Delete Then
                mnuItemDel_Click(sender, e)
                Return
            End If
        End If
    End Sub

    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbGenre.SelectedIndexChanged
    End Sub

    Private Sub ComboBox_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbGenre.TextChanged
        ChangeSelectedListItemSubText(DirectCast(sender, ComboBox).Tag, DirectCast(sender, ComboBox).Text)
    End Sub

    Private Sub udNormalize_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles udNormalize.TextChanged
        Effect_Change()
    End Sub

    Private Sub mnuItemDel_Click(ByVal sender As System.Object, ByVal e As EventArgs) Handles mnuItemDel.Click, chDeleteItem.Click
        ' Comparison operators run left to right here, so this reads (ActiveControl Is lvwList) =
        ' False, and the handler returns unless the list has focus.
        If Me.ActiveControl Is lvwList = False Then Return
        If lvwList.SelectedIndices.Count = 0 Then Return
        '-----削除して次を選択するヤツ
        Dim lngIndex As Integer = lvwList.SelectedIndices(0)

        Dim item As ListViewItem
        For Each item In lvwList.SelectedItems
            item.Remove()
        Next

        '次を選択
        If lvwList.Items.Count = 0 Then Return
        ' Reselects at the old first index, or at the last row when the list got shorter. For
        ' example, with 5 rows where indices 3 and 4 are deleted, 3 rows remain, 3 is past the
        ' last index 2, and so row 2 is selected.
        If lvwList.Items.Count - 1 < lngIndex Then
            lvwList.Items(lvwList.Items.Count - 1).Selected = True
            Return
        End If
        lvwList.Items(lngIndex).Selected = True
    End Sub

    Private Sub mnuItemDelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemDelAll.Click, chDeleteAllItem.Click
        lvwList.Items.Clear()
    End Sub

    Private Sub mnuItemSelAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemSelAll.Click, chSelectAllItem.Click
        Dim item As ListViewItem
        For Each item In lvwList.Items
            item.Selected = True
        Next
    End Sub

    Private Sub mnuItemUnselAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuItemUnselAll.Click
        Dim item As ListViewItem
        For Each item In lvwList.Items
            item.Selected = False
        Next
    End Sub
    Private Sub mnuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuAbout.Click
        Dim f As New frmAbout
        f.ShowDialog(Me)
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub mnuOpenFolder_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenFolder.Click, chFolderOpen.Click
        Dim dlg As New DirectoryDialog
        Dim bolSubDir As Boolean
        Dim strAllFiles() As String
        Dim strOldTitle As String = Me.Text

        If dlg.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            ' The answer decides whether ScanDirectory descends into subfolders. No is the default
            ' button.
            If MessageBox.Show(LangReaderRead("Msg.SearchSubDir"), "", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button2, MessageBoxOptions.ServiceNotification) = Windows.Forms.DialogResult.Yes Then
                bolSubDir = True
            Else
                bolSubDir = False
            End If

            ' The title shows the scan is running, and DoEvents repaints it before the scan blocks
            ' the interface.
            Me.Text = strOldTitle & LangReaderRead("Msg.SearchingSubDir")
            Application.DoEvents()
            Dim strSelected As String = dlg.Selected.ToString
            dlg = Nothing
            ' Gives a one-slot array for ScanDirectory to fill, and then hands the whole array to
            ' OpenFileNames.
            ReDim strAllFiles(0)
            ScanDirectory(strSelected, bolSubDir, strAllFiles)
            Me.Text = strOldTitle

            OpenFileNames(strAllFiles)
        End If
    End Sub
    Private Sub mnuOpenEncodeList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenEncodeList.Click
        Dim dlg As New OpenFileDialog()
        dlg.Filter = "EncodeList(*.ael)|*.ael"
        dlg.Multiselect = True

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Dim strFilename As String
            ' Each chosen list file is opened in turn, in the order the dialog returns them.
            For Each strFilename In dlg.FileNames
                OpenEncodeList(strFilename)
            Next
        End If
    End Sub

    Private Sub mnuSaveEncodeList_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSaveEncodeList.Click
        Dim dlg As New SaveFileDialog()
        dlg.Filter = "EncodeList(*.ael)|*.ael"

        If dlg.ShowDialog() = Windows.Forms.DialogResult.OK Then
            SaveEncodeList(dlg.FileName)
        End If

    End Sub

    Private Sub mnuEncodeStart_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEncodeStart.Click
        If lvwList.Items.Count = 0 Then
            MessageBox.Show(LangReaderRead("Err.NoEncodeItem"))
            Return
        End If

        ' A converter that still exists means a run is already going, so a second click does
        ' nothing.
        If IsNothing(AudioConv) = False Then Return

        'エンコードするファイルリストを作る
        Dim IntMax As Integer = lvwList.Items.Count
        Dim IntNow As Integer = 0
        ' EncodeStarting is called before the loop, and EncodeFinished or EncodeEnded after it, so
        ' the two are always paired.
        EncodeStarting()

        'コンバータを設定
        AudioConv = New AudioConverterCore()

        'プログレスバーを表示
        pbTotal.Maximum = IntMax

        '分のエンコードステータスを設定
        Dim item As ListViewItem
        For Each item In lvwList.Items
            IntNow += 1
            ' The total bar counts rows visited, skipped ones included, so it reaches IntMax even
            ' when completed rows are passed over.
            pbTotal.Value = IntNow
            lblTotal.Text = IntNow & "/" & IntMax
            ' After the screen update, the row is encoded when SkipEncodedItem is off. It is also
            ' encoded when that setting is on and its status text differs from the localized
            ' completion message.
            Application.DoEvents()

            'エンコードするステータスかどうか
            If (Not IniManager.ReadBoolean("DATA", "SkipEncodedItem", False)) Or (IniManager.ReadBoolean("DATA", "SkipEncodedItem", False) And item.SubItems(ListSubItem_Status).Text <> LangReaderRead("Msg.Comp")) Then
                '飛ばさないならエンコード
                Dim strErr As String = EncodeItemByItem(item)
                ' The stop request comes back as the localized stop text. Any other returned
                ' message lets the loop go on to the next row.
                If strErr = LangReaderRead("Msg.StopByUser") Then
                    'ユーザーに止められた
                    EncodeEnded()
                    AudioConv = Nothing
                    Return
                End If
            End If
        Next item
        EncodeFinished()
        ' Clearing AudioConv after the run is what lets the guard above accept the next start.
        AudioConv = Nothing
    End Sub

    Private Sub AudioConv_ChangeProgress(ByVal intValue As Integer, ByVal intMax As Integer) Handles AudioConv.ChangeProgress
        Dim intNow As Short

        ' Any failing line in this handler is passed over and the remaining lines still run. The
        ' percentage is Int(value / max * 100), so 150 of 600 gives 25.
        On Error Resume Next
        '今何パーセント?
        intNow = Int(intValue / intMax * 100)
        '表示
        lblConvStatus.Text = AudioConv.ConvertingStatus & " (" & intNow.ToString & "%)"
        pbConvProg.Value = intNow
        ' With 25 percent on the 3rd of 10 rows, the title reads the converting text followed by
        ' "25% (3/10)".
        Text = LangReaderRead("Msg.Converting") & " " & intNow & "% " & "(" & pbTotal.Value & "/" & pbTotal.Maximum & ")"
    End Sub

    Private Sub mnuEncodeStop_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEncodeStop.Click
        If AudioConv Is Nothing Then Return
        ' Only asks the converter to stop. The running loop ends when EncodeItemByItem returns the
        ' stop text.
        AudioConv.StopEncode()
    End Sub


    Private Sub mnuExit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuExit.Click
        Me.Close()
    End Sub
    Private Sub frmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        ' Closing is cancelled while a conversion is active, so the cleanup below runs only when
        ' no encoding is in progress.
        If IsNothing(AudioConv) = False Then
            If AudioConv.NowEncoding Then
                MessageBox.Show(LangReaderRead("Msg.CannotExit"))
                e.Cancel = True
                Return
            End If
        End If
        'タイマ停止
        Timer1.Enabled = False
        ' The timer is stopped first so that no refresh runs while the player and the mutex are
        ' being released.
        Timer1.Close()
        Timer1 = Nothing
        AppMutex.ReleaseMutex()
        AppMutex = Nothing

        '再生停止
        If IsNothing(AudioPlayer) = False Then
            AudioPlayer.Close()
            AudioPlayer = Nothing
        End If
    End Sub

    Private Sub AudioConv_ChangeStatus(ByVal strMsg As String) Handles AudioConv.ChangeStatus
        lblConvStatus.Text = strMsg
        ' EncodingListIndex picks the row being converted, and its status column mirrors the
        ' converter's message.
        lvwList.Items(EncodingListIndex).SubItems(ListSubItem_Status).Text = strMsg
        ' DoEvents lets the label and the row repaint while the conversion holds the thread.
        Application.DoEvents()
    End Sub

    Private Sub mnuOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOptions.Click
        Dim f As New Options
        f.ShowDialog(Me)
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub lvwList_DragDrop(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvwList.DragDrop
        'お、ドロップか
        If e.Data.GetDataPresent(DataFormats.FileDrop) Then
            ' Index 0 is never filled. Each accepted path is appended after it by growing the
            ' array by one slot.
            Dim strTmpArray(0) As String
            Dim fil As Object
            Dim strOldTitle As String = Me.Text

            Me.Text = strOldTitle & " " & LangReaderRead("Msg.AddFiles")
            Application.DoEvents()

            For Each fil In CType(e.Data.GetData(DataFormats.FileDrop), Array)
                '中にあったファイルがサポートしているものならば
                If InStr(SupportFileExt, LCase(Mid(CStr(fil), InStrRev(CStr(fil), ".") + 1))) > 0 Then
                    ReDim Preserve strTmpArray(UBound(strTmpArray) + 1)
                    strTmpArray(strTmpArray.GetUpperBound(0)) = fil.ToString
                Else
                    'フォルダだったら
                    Dim DirInfo As New System.IO.DirectoryInfo(fil)
                    ' A path that is neither a supported file nor an existing folder is dropped
                    ' without a message.
                    If DirInfo.Exists Then
                        'フォルダが存在するなら
                        'フォルダの中にまだフォルダがあれば確認用
                        If DirInfo.GetDirectories.Length = 0 Then
                            '全てのファイル！
                            ScanDirectory(fil, False, strTmpArray)
                        Else
                            'フォルダがある
                            'サブフォルダも追加するかどうか
                            If MessageBox.Show(LangReaderRead("Msg.SearchSubDir") & " (" & fil & ")", "", MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.ServiceNotification) = Windows.Forms.DialogResult.Yes Then
                                'サブフォルダも追加する場合
                                ScanDirectory(fil, True, strTmpArray)
                            Else
                                ' A folder with subfolders asks first, with Yes as the default. A
                                ' folder without subfolders is scanned flat without asking.
                                ScanDirectory(fil, False, strTmpArray)
                            End If
                        End If
                    End If
                End If
            Next fil

            Me.Text = strOldTitle
            ' The title note is removed before the collected paths are added to the list.
            OpenFileNames(strTmpArray)
        End If
    End Sub

    Private Sub lvwList_DragEnter(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles lvwList.DragEnter
        ' Every drag is accepted on entry. Filtering happens on drop.
        e.Effect = DragDropEffects.All
    End Sub

    Private Sub mnuVisSideWindowTab_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVisSideWindowTab.Click
        mnuVisSideWindowTab.Checked = Not (mnuVisSideWindowTab.Checked)
        ' The menu check and the tab's visibility are kept equal, and then the side window is
        ' rebuilt for the new layout.
        FlatTab.Visible = mnuVisSideWindowTab.Checked
        BuildSidewindow()
    End Sub

    Private Sub lvwList_AfterLabelEdit(ByVal sender As Object, ByVal e As System.Windows.Forms.LabelEditEventArgs) Handles lvwList.AfterLabelEdit
        ' A Nothing label, as from an edit left unchanged, also equals "" in Visual Basic, so only
        ' a real new name goes on.
        If e.Label = "" Then
            e.CancelEdit = True
            Return
        End If
        ' Writing the box raises TextChanged, so the file-title column follows the new label
        ' through the box's Tag.
        txtFileName.Text = e.Label
    End Sub

    Private Sub mnuPlay_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPlay.Click
        If lvwList.SelectedItems.Count = 0 Then Return
        ' Column 12 holds the full path. Process.Start opens it with the program the shell
        ' associates with it. Under Mono, with no such program, Process.Start throws and the
        ' exception would end the program; so here and in the web links it is passed over.
        On Error Resume Next
        Process.Start(lvwList.SelectedItems(0).SubItems(ListSubItem_InputFile).Text)
    End Sub

    Private Sub mnuBugReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuBugReport.Click
        On Error Resume Next
        Process.Start("http://bbs.example/Board01?user=samplesoft")
    End Sub

    Private Sub mnuGetNewer_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuGetNewer.Click
        On Error Resume Next
        Process.Start("http://www.samplesoft.example/")
    End Sub

    Private Sub mnuRename_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuRename.Click
        ' Renaming needs the list to have focus, so the menu shortcut does not start an edit while
        ' typing in a box.
        If lvwList.Focused = False Then Return
        If lvwList.SelectedItems.Count = 0 Then Return
        lvwList.SelectedItems(0).BeginEdit()
    End Sub

    Private Sub mnuOpenCDTrack_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuOpenCDTrack.Click, chCDOpen.Click
        'CDトラック表示
        Dim f As New CD(Me)
        f.ShowDialog(Me)
        f.Dispose()
        f = Nothing
    End Sub

    Private Sub chkStereoToMono_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles chkStereoToMono.CheckedChanged
        Effect_Change()
    End Sub

    Private Sub mnuDelConvertedItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuDelConvertedItem.Click
        Dim item As ListViewItem
        ' A copy of the rows: Mono's Items enumerator skips the row after one removed.
        For Each item In New ArrayList(lvwList.Items)
            ' Rows are matched on the localized completion text, the same text the encode loop
            ' compares when skipping rows.
            If item.SubItems(ListSubItem_Status).Text = LangReaderRead("Msg.Comp") Then
                item.Remove()
            End If
        Next item
    End Sub

    Private Sub AudioFormatSetting1_OnSizeChange(ByVal NewHeight As Integer) Handles AudioFormatSetting1.OnSizeChange
        AudioFormatSetting1.Height = NewHeight
        ' When the tab strip is shown, the side window is not rebuilt on a size change.
        If FlatTab.Visible Then Return
        BuildSidewindow()
    End Sub

    Private Sub TextBox_Enter(ByVal sender As Object, ByVal e As EventArgs) Handles txtFileName.GotFocus, txtFolder.GotFocus, txtTitle.GotFocus, txtComment.GotFocus, txtArtist.GotFocus, txtAlbum.GotFocus
        ' ControlEnter marks that focus has just arrived, so the next MouseUp can reselect the
        ' text.
        ControlEnter = True
        'フォーカス表示
        If IniManager.ReadBoolean("DATA", "FocusSelect", True) Then DirectCast(sender, TextBox).SelectAll()
    End Sub

    Private Sub TextBox_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txtFileName.MouseUp, txtFolder.MouseUp, txtTitle.MouseUp, txtComment.MouseUp, txtArtist.MouseUp, txtAlbum.MouseUp
        ' A click that gives focus places the caret after GotFocus selected the text. The first
        ' MouseUp selects everything again, and clearing ControlEnter lets later clicks place the
        ' caret normally.
        If IniManager.ReadBoolean("DATA", "FocusSelect", True) AndAlso ControlEnter Then
            ControlEnter = False
            DirectCast(sender, TextBox).SelectAll()
        End If
    End Sub

    Private Sub mnuEncodeOneItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEncodeOneItem.Click, chEncodeOneItem.Click
        If lvwList.SelectedItems.Count < 1 Then Return
        ' Unlike the full run, an existing converter is reused rather than refused, and selected
        ' rows are encoded whatever their status.
        If AudioConv Is Nothing Then AudioConv = New AudioConverterCore

        EncodeStarting()
        Dim item As ListViewItem
        For Each item In lvwList.SelectedItems
            'エンコード
            Dim strErr As String = EncodeItemByItem(item)
            If strErr = LangReaderRead("Msg.StopByUser") Then
                Exit For
            End If
        Next item
        ' Ends with EncodeEnded rather than EncodeFinished, whether the loop ran to the end or was
        ' stopped.
        AudioConv = Nothing
        EncodeEnded()
    End Sub
    Private Sub mnuSupportForum_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuSupportForum.Click
        On Error Resume Next
        Process.Start("http://forum.example/bbs2/cf.cgi?id=sampleforum")
    End Sub

    Private Sub mnuPostFunction_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPostFunction.Click
        On Error Resume Next
        Process.Start("http://bbs.example/samplesoft/bbs")
    End Sub

    Private Sub mnuXreaHomepage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuXreaHomepage.Click
        On Error Resume Next
        Process.Start("http://samplesoft.example/")
    End Sub

    Private Sub mnuEnglishHomepage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuEnglishHomepage.Click
        On Error Resume Next
        Process.Start("http://samplesoft.example/en/")
    End Sub

    Private Sub mnuPriority_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuPriority3.Click, mnuPriority2.Click, mnuPriority1.Click, mnuPriority4.Click, mnuPriority5.Click
        ' The array order maps menu positions to levels, so the sender at index i asks SetPriority
        ' for level i + 1, giving levels 1 to 5.
        Dim menuPriority() As MenuItem = {mnuPriority1, mnuPriority2, mnuPriority3, mnuPriority4, mnuPriority5}
        Dim i As Integer
        Dim BeforeSel As Integer = -1
        For i = 0 To menuPriority.GetUpperBound(0)
            ' Whatever entry was checked is remembered and unchecked, so when SetPriority succeeds
            ' only the chosen entry is left checked.
            If menuPriority(i).Checked Then
                BeforeSel = i
                menuPriority(i).Checked = False
            End If
            If menuPriority(i) Is sender Then
                '自分！
                If SetPriority(i + 1) Then
                    menuPriority(i).Checked = True
                Else
                    ' A previous entry further down is not unchecked yet, so it is left checked.
                    If BeforeSel >= 0 Then menuPriority(BeforeSel).Checked = True
                    Exit For
                End If
            End If
        Next i
    End Sub
#End Region

    ''Infoパネル用の処理ルーチン
    Private Sub SetInfoData()
        'インフォデータ設定
        InfoDatas.Title(6) = LangReaderRead("frmMain.InfoPanel.Platform")
        ' Slots 6 to 8 hold platform, OS version and runtime version, which do not change while
        ' the program runs.
        InfoDatas.Value(6) = Environment.OSVersion.Platform.ToString
        InfoDatas.Title(7) = LangReaderRead("frmMain.InfoPanel.OSVer")
        InfoDatas.Value(7) = Environment.OSVersion.Version.ToString
        InfoDatas.Title(8) = LangReaderRead("frmMain.InfoPanel.NETVer")
        InfoDatas.Value(8) = Environment.Version.ToString
    End Sub
    ''' <summary>
    ''' The titles and values are parallel arrays joined with line breaks, so the two labels line up
    ''' row by row. Slots 0 and 1 hold the item count and the selected count.
    ''' </summary>
    Private Sub RefreshInfoData()
        'インフォデータ設定
        InfoDatas.Title(0) = LangReaderRead("frmMain.InfoPanel.ItemCount")
        InfoDatas.Value(0) = lvwList.Items.Count
        InfoDatas.Title(1) = LangReaderRead("frmMain.InfoPanel.SelItemCount")
        InfoDatas.Value(1) = lvwList.SelectedItems.Count

        'みるびじゅある？
        lblInfoTitle.Text = Join(InfoDatas.Title, ControlChars.CrLf)
        lblInfoValue.Text = Join(InfoDatas.Value, ControlChars.CrLf)
    End Sub

    Private Sub Timer1_Elapsed(ByVal sender As Object, ByVal e As System.Timers.ElapsedEventArgs) Handles Timer1.Elapsed
        '--システム情報
        InfoDatas.Title(3) = LangReaderRead("frmMain.InfoPanel.Garbage")
        ' Managed heap size in whole KB, so 5,242,880 bytes shows as "5120 KB".
        InfoDatas.Value(3) = GC.GetTotalMemory(False) \ 1024 & " KB"

        InfoDatas.Title(4) = LangReaderRead("frmMain.InfoPanel.UseMem")
        Dim lngSize As Integer = Environment.WorkingSet
        ' A working set reading of zero is shown as the unknown text rather than as "0 KB".
        If lngSize = 0 Then
            InfoDatas.Value(4) = LangReaderRead("frmMain.InfoPanel.Unknow")
        Else
            InfoDatas.Value(4) = (lngSize \ 1024) & " KB"
        End If

        'Infoの更新
        RefreshInfoData()

        'プレイヤー
        PlayerTimer_Elapsed()
    End Sub


#Region "Player関係"
    Private Sub PlayerTimer_Elapsed()
        ' No player instance means nothing is loaded. The controls are disabled and the labels
        ' reset to zero time and empty text.
        If IsNothing(AudioPlayer) Then
            '音楽が止まっている
            mnuPlayerStop.Enabled = False
            mnuPlayerPause.Enabled = False
            btnPlayerStop.Enabled = False
            btnPlayerPause.Enabled = False
            lblPlayerStatus.Text = "Stopped"
            csSeeker.Maximum = 0
            lblPlayingTime.Text = ConvertMSEC(0) & " / " & ConvertMSEC(0)
            lblPlayingTitle.Text = ""
            lblPlayingFormat.Text = ""
        Else
            '音楽が動いている
            mnuPlayerStop.Enabled = True
            mnuPlayerPause.Enabled = True
            btnPlayerStop.Enabled = True
            btnPlayerPause.Enabled = True
            Select Case AudioPlayer.GetStatus
                Case AudioPlayerCore.PlayerStatus.Paused
                    lblPlayerStatus.Text = "Paused"
                Case AudioPlayerCore.PlayerStatus.Playing
                    lblPlayerStatus.Text = "Playing"
                Case AudioPlayerCore.PlayerStatus.Stopped
                    ' A player that exists but has stopped keeps its title and format labels, and
                    ' returns before the seeker is refreshed.
                    lblPlayerStatus.Text = "Stopped"
                    csSeeker.Maximum = 0
                    lblPlayingTime.Text = ConvertMSEC(0) & " / " & ConvertMSEC(0)
                    Return
            End Select

            lblPlayingFormat.Text = AudioformatToFormatName(AudioPlayer.PlayerParam.AudioFormatType)
            lblPlayingTitle.Text = m_PlayerPlayingTitle
            ' Titles longer than 32 ASCII bytes scroll. Each tick moves the first four characters
            ' to the end, so "ABCDEFGH" becomes "EFGHABCD", and the label shows the new text on
            ' the next tick.
            If Encoding.ASCII.GetByteCount(m_PlayerPlayingTitle) > 32 Then
                '文字が入りきらない
                m_PlayerPlayingTitle = m_PlayerPlayingTitle.Substring(4) & m_PlayerPlayingTitle.Substring(0, 4)
            End If

            'シーカーが状態を変えており場合はいじるな
            If csSeeker.Seeking = False Then
                ' While the user drags the seeker, its position is not overwritten from the
                ' player.
                csSeeker.Maximum = AudioPlayer.Length
                csSeeker.Value = AudioPlayer.Position
                lblPlayingTime.Text = ConvertMSEC(AudioPlayer.Position) & " / " & ConvertMSEC(AudioPlayer.Length)
            End If
        End If
    End Sub

    Public Function ConvertMSEC(ByVal Msec As Integer) As String
        ' Milliseconds become whole seconds and then split into hours, minutes and seconds. For
        ' example, 3,725,000 gives 3725 seconds, which is 1 hour with 125 left, then 2 minutes and
        ' 5 seconds, giving "1:02:05".
        Dim strValue As String = CStr(Msec \ 1000)
        Dim Hour As String = CStr(CLng(strValue) \ (60 * 60))
        strValue = CStr(CDbl(strValue) Mod (60 * 60))
        Dim Min As String = CStr(CLng(strValue) \ 60)
        strValue = CStr(CDbl(strValue) Mod 60)
        Dim Sec As String = strValue

        ' The hour part appears only when it is not zero and is not padded. 65,000 gives "01:05",
        ' while minutes and seconds are always two digits.
        If CDbl(Hour) = 0 Then
            Hour = ""
        Else
            Hour &= ":"
        End If
        Min = Min.PadLeft(2, "0"c) & ":"
        Sec = Sec.PadLeft(2, "0"c)

        Return Hour & Min & Sec
    End Function

    Private Sub PlayerPrev(ByVal sender As Object, ByVal e As EventArgs) Handles btnPlayerPrev.Click, mnuPlayerPrevious.Click
        'リストがあるなら
        If lvwList.Items.Count > 0 Then
            'まず止める
            If IsNothing(AudioPlayer) = False Then
                ' Any current playback is closed before a new player is made, so only one instance
                ' plays at a time.
                AudioPlayer.Close()
                AudioPlayer = Nothing
            End If

            'インデックスを変更
            m_AudioPlayerPlayingIndex -= 1
            ' Stepping back from the first row wraps to the last one. The second check brings the
            ' index back to 0 when rows were removed since the last play.
            If m_AudioPlayerPlayingIndex < 0 Then m_AudioPlayerPlayingIndex = lvwList.Items.Count - 1
            If m_AudioPlayerPlayingIndex >= lvwList.Items.Count Then m_AudioPlayerPlayingIndex = 0

            'インスタンスを生成
            AudioPlayer = New AudioPlayerCore()

            'ファイルを読み込む
            AudioPlayer.FileOpen(lvwList.Items(m_AudioPlayerPlayingIndex).SubItems(ListSubItem_InputFile).Text)
            ' The six trailing spaces give the scrolling title a gap between its end and its
            ' repeated start.
            m_PlayerPlayingTitle = lvwList.Items(m_AudioPlayerPlayingIndex).SubItems(ListSubItem_FileTitle).Text & "      "
            AudioPlayer.PlayerPlay()

            ' The volume is applied from the volume slider after playback has started.
            AudioPlayer.Volume = csVolume.Value

            ' All rows are unselected so that only the playing row ends up selected. This
            ' selection change also refreshes the edit boxes.
            mnuItemUnselAll_Click(sender, e)
            '次を選択
            lvwList.Items(m_AudioPlayerPlayingIndex).Selected = True
            ' Refreshing at once shows the new track without waiting for the next timer tick.
            lvwList.Items(m_AudioPlayerPlayingIndex).EnsureVisible()
            'ステータス表示
            PlayerTimer_Elapsed()
        End If
    End Sub

    Private Sub PlayerStop(ByVal sender As Object, ByVal e As EventArgs) Handles btnPlayerStop.Click, mnuPlayerStop.Click
        If IsNothing(AudioPlayer) = False Then
            AudioPlayer.Close()
            AudioPlayer = Nothing
            ' The seeker's Tag is cleared together with the player.
            csSeeker.Tag = ""
            'ステータス表示
            PlayerTimer_Elapsed()
        End If
    End Sub

    Private Sub PlayerPause(ByVal sender As Object, ByVal e As EventArgs) Handles btnPlayerPause.Click, mnuPlayerPause.Click
        If IsNothing(AudioPlayer) = False Then
            ' The display is refreshed at once so the status label shows the player's new state.
            AudioPlayer.PlayerPause()
            'ステータス表示
            PlayerTimer_Elapsed()
        End If
    End Sub

#End Region

End Class
