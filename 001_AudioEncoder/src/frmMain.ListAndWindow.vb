' Builds and edits the encoder's file list and lays out the main window around it. Rows come from
' folder scans, command-line files, reopened lists or other callers. Each row gets a fixed set of
' sub-items: status, output format, effects, output folder, input path and tag fields. The side
' controls and menu handlers read and rewrite the selected rows through those sub-item indices.
' The load and close handlers share the settings file for window bounds, column widths and view
' flags, so both use the same key names.
Imports elveVan
Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Code Modules"

    'フォルダのパスからファイルを集める
    Private Sub ScanDirectory(ByVal DirPath As String, ByVal ScanSubDir As Boolean, ByRef aryFiles() As String)
        ' Each file's extension is lower-cased before lookup, so the extension list is expected in
        ' lower case. For example, "D:\m\Song.MP3" yields "mp3". A name with no dot makes InStrRev
        ' return 0, so the whole lower-cased path is looked up instead.
        Dim Extensions = Split(SupportFileExt, " ")
        Dim di As New System.IO.DirectoryInfo(DirPath)
        Try
            Dim i As Integer
            Dim FileName As String
            ' aryFiles must already be an array; an empty one has upper bound -1, so the first
            ' match grows it to one slot. If it is Nothing, GetUpperBound throws and the Catch
            ' swallows it, so that folder adds nothing.
            If di.GetFiles.GetLength(0) > 0 Then
                For i = 0 To di.GetFiles.GetUpperBound(0)
                    FileName = DirectCast(di.GetFiles.GetValue(i), System.IO.FileInfo).FullName
                    If Array.IndexOf(Extensions, LCase(Mid(FileName, InStrRev(FileName, ".") + 1))) >= 0 Then
                        ReDim Preserve aryFiles(aryFiles.GetUpperBound(0) + 1)
                        aryFiles(aryFiles.GetUpperBound(0)) = FileName
                    End If
                Next i
            End If
            ' Each recursive call has its own Try, so an unreadable subfolder is skipped and the
            ' scan goes on with its siblings. Matches accumulate into the same ByRef array, with
            ' each folder's files before its subfolders' files.
            If ScanSubDir Then
                For i = 0 To di.GetDirectories.GetUpperBound(0)
                    ScanDirectory(DirectCast(di.GetDirectories.GetValue(i), System.IO.DirectoryInfo).FullName, ScanSubDir, aryFiles)
                Next i
            End If
        Catch
        End Try
    End Sub




    '選択されているリストビューアイテムのサブアイテムをすべて変更
    Private Sub ChangeSelectedListItemSubText(ByVal SubIndex As Integer, ByVal Text As String)
        ' While bChangeSubItem is False the call changes nothing. Otherwise every selected row
        ' gets the same text in the given column.
        If bChangeSubItem = False Then Exit Sub
        Dim x As ListViewItem
        For Each x In lvwList.SelectedItems
            x.SubItems(SubIndex).Text = Text
        Next
    End Sub

    '別アプリから呼び出されたときに追加するためのもの
    Public Sub AddListItemFromOther(ByVal FileName As String, ByVal OutFolder As String, ByVal InFile As String, ByVal Tag As elveVan.TagInfoManager.TagInfo)
        ' The output folder falls back in order: the argument, then the DefaultOutputFolder
        ' setting, then the root of the executable's path (e.g. "C:\").
        Dim EffectsStr As String
        Dim x As ListViewItem
        Dim i As Integer
        ' Column 0 is the row's own text, so Columns.Count - 1 empty sub-items are added to make
        ' every ListSubItem_* index valid before it is written.
        x = lvwList.Items.Add(FileName)
        For i = 1 To lvwList.Columns.Count - 1
            x.SubItems.Add("")
        Next
        If IniManager.ReadBoolean("DATA", "DefaultNormalize", False) Then
            ' The default effect is stored as label:percent, e.g. "Normalize:100%", which is the
            ' token form Effect_Set reads back.
            EffectsStr = LangReaderRead("efct.Normalize") & ":" & IniManager.ReadInteger("DATA", "DefaultNormalizePer", 100) & "%"
        Else
            EffectsStr = LangReaderRead("Msg.Nothing")
        End If

        x.SubItems(ListSubItem_Status).Text = LangReaderRead("Msg.Standby")
        x.SubItems(ListSubItem_OutFormat).Text = AudioFormatSetting1.ReadSettingForDefault
        x.SubItems(ListSubItem_Effect).Text = EffectsStr
        If OutFolder = "" Then
            OutFolder = IniManager.ReadString("DATA", "DefaultOutputFolder", "")
            If OutFolder = "" Then
                OutFolder = IO.Path.GetPathRoot(Application.ExecutablePath)
            End If
        End If
        x.SubItems(ListSubItem_OutputFolder).Text = OutFolder
        x.SubItems(ListSubItem_InputFile).Text = InFile
        x.SubItems(ListSubItem_Album).Text = Tag.Album
        x.SubItems(ListSubItem_Artist).Text = Tag.Artist
        x.SubItems(ListSubItem_Comment).Text = Tag.Comment
        x.SubItems(ListSubItem_Genre).Text = Tag.Genre
        x.SubItems(ListSubItem_Title).Text = Tag.Title
        x.SubItems(ListSubItem_TrackNum).Text = Tag.TrackNo
        x.SubItems(ListSubItem_Year).Text = Tag.Year
    End Sub

    'リストビューにファイルを追加
    Private Sub AddListItemFromFile(ByVal strFile As String, Optional ByVal lx As ListViewItem = Nothing)
        ' With On Error Resume Next, a failing tag read or lookup skips only that statement. The
        ' row is still added with whatever fields could be filled.
        On Error Resume Next
        Dim EffectsStr As String
        Dim i As Integer
        Dim TagInfo As TagInfoManager.TagInfo
        TagInfo = New elveVan.TagInfoManager(strFile).ReadTagInfo
        ' When an existing row is passed in it is filled in place and keeps its text; otherwise a
        ' new row named after the file is added.
        If IsNothing(lx) Then
            lx = lvwList.Items.Add(GetFileTitle(strFile, True))
        End If
        For i = 1 To lvwList.Columns.Count - 1
            lx.SubItems.Add("")
        Next
        If IniManager.ReadBoolean("DATA", "DefaultNormalize", False) Then
            EffectsStr = LangReaderRead("efct.Normalize") & ":" & IniManager.ReadInteger("DATA", "DefaultNormalizePer", 100) & "%"
        Else
            EffectsStr = LangReaderRead("Msg.Nothing")
        End If

        lx.SubItems(ListSubItem_Status).Text = LangReaderRead("Msg.Standby")
        lx.SubItems(ListSubItem_OutFormat).Text = AudioFormatSetting1.ReadSettingForDefault
        lx.SubItems(ListSubItem_Effect).Text = EffectsStr
        ' IIf evaluates both branches; with no default output folder the row uses the input file's
        ' own folder.
        lx.SubItems(ListSubItem_OutputFolder).Text = IIf(IniManager.ReadString("DATA", "DefaultOutputFolder", "") = "", GetFolderName(strFile), IniManager.ReadString("DATA", "DefaultOutputFolder", ""))
        lx.SubItems(ListSubItem_InputFile).Text = strFile
        lx.SubItems(ListSubItem_Album).Text = TagInfo.Album
        lx.SubItems(ListSubItem_Artist).Text = TagInfo.Artist
        lx.SubItems(ListSubItem_Comment).Text = TagInfo.Comment
        lx.SubItems(ListSubItem_Genre).Text = TagInfo.Genre
        lx.SubItems(ListSubItem_Title).Text = TagInfo.Title
        lx.SubItems(ListSubItem_TrackNum).Text = TagInfo.TrackNo
        lx.SubItems(ListSubItem_Year).Text = TagInfo.Year
    End Sub

    ''' <summary>
    ''' Switches between two layouts of the side panels. In tab mode, all five panels share the
    ''' origin and only the tab's current panel is shown. In stacked mode, they are placed top to
    ''' bottom and the tab strip is hidden.
    ''' </summary>
    Private Sub BuildSidewindow()
        If FlatTab.Visible Then
            Dim Loc As New System.Drawing.Point(0, 0)
            ' The -1 overlaps the panel body with the tab strip's bottom pixel.
            pnlBody.Top = FlatTab.Top + FlatTab.Height - 1
            AudioFormatSetting1.Visible = False
            pnlEffect.Visible = False
            pnlFileInfo.Visible = False
            pnlTagInfo.Visible = False
            pnlInfo.Visible = False
            AudioFormatSetting1.Location = Loc
            pnlEffect.Location = Loc
            pnlFileInfo.Location = Loc
            pnlTagInfo.Location = Loc
            pnlInfo.Location = Loc
            FlatTab_TabSelectChange(FlatTab.SelectedIndex)
            ' Makes the body end at the list's bottom edge. For example, list top 30 and height
            ' 300 with body top 50 gives height 280, ending at 330.
            pnlBody.Height = lvwList.Height - pnlBody.Top + lvwList.Top
        Else
            pnlBody.Top = FlatTab.Top
            AudioFormatSetting1.Visible = True
            pnlEffect.Visible = True
            pnlFileInfo.Visible = True
            pnlTagInfo.Visible = True
            pnlInfo.Visible = True
            AudioFormatSetting1.Location = New System.Drawing.Point(0, 0)
            ' Stacked order: format settings, file info, tags, effects, info. Each panel starts at
            ' the previous one's bottom.
            pnlFileInfo.Location = New System.Drawing.Point(0, AudioFormatSetting1.Height)
            pnlTagInfo.Location = New System.Drawing.Point(0, pnlFileInfo.Top + pnlFileInfo.Height)
            pnlEffect.Location = New System.Drawing.Point(0, pnlTagInfo.Top + pnlTagInfo.Height)
            pnlInfo.Location = New System.Drawing.Point(0, pnlEffect.Top + pnlEffect.Height)
            FlatTab.Visible = False
            pnlBody.Height = lvwList.Height - pnlBody.Top + lvwList.Top
        End If
    End Sub

    ''' <summary>
    ''' Loads the effect checkboxes from a row's effects text. Both boxes are cleared first, so a
    ''' Nothing row or an empty text leaves them unchecked.
    ''' </summary>
    Private Sub Effect_Set(ByVal Item As ListViewItem)
        chkStereoToMono.Checked = False
        chkNormalize.Checked = False
        If IsNothing(Item) Then Exit Sub
        Dim i As Integer
        Dim str() As String
        ' Tokens are space-separated, matching the "Mixdown Normalize:80% " form that
        ' Effect_Change writes.
        str = Split(Item.SubItems(ListSubItem_Effect).Text, " ")
        For i = 0 To str.GetUpperBound(0)
            Try
                If str(i) = LangReaderRead("efct.Mixdown") Then
                    chkStereoToMono.Checked = True
                ElseIf String.Compare(str(i), 0, LangReaderRead("efct.Normalize"), 0, LangReaderRead("efct.Normalize").Length) = 0 Then
                    chkNormalize.Checked = True
                    ' Drops the last character, e.g. "Normalize:80%" becomes "Normalize:80"; the
                    ' text after ":" then gives 80. A non-numeric value or one outside
                    ' udNormalize's range throws, and that token is skipped by the Catch.
                    str(i) = str(i).Substring(0, str(i).Length - 1)
                    udNormalize.Value = CInt(Replace(Mid(str(i), InStr(str(i), ":") + 1), "%", ""))
                End If
            Catch
            End Try
        Next
    End Sub

    Private Sub Effect_Change()
        Dim text As String
        If chkStereoToMono.Checked Then
            text &= LangReaderRead("efct.Mixdown") & " "
        End If
        If chkNormalize.Checked Then
            ' This produces e.g. "Normalize:80% ". The label:value% form is what Effect_Set parses
            ' back. Text, not Value: under Mono, reading Value while digits are typed re-validates
            ' the box and scrambles the typing.
            text &= LangReaderRead("efct.Normalize") & ":" & udNormalize.Text & "% "
        End If
        ' With no effect checked the row shows the "nothing" label rather than an empty cell.
        If text = "" Then
            text = LangReaderRead("Msg.Nothing")
        End If
        ChangeSelectedListItemSubText(ListSubItem_Effect, text)
    End Sub

    '選択されているアイテムが無いならば選択
    Private Sub SelectFirstItemIfNoSelecteds()
        ' Selects row 0 only when the list has rows and none are selected; otherwise selection is
        ' left alone.
        If lvwList.Items.Count > 0 Then
            If lvwList.SelectedItems.Count <= 0 Then
                lvwList.Items(0).Selected = True
            End If
        End If
    End Sub


#End Region

#Region "Menu Call"

    Private Sub mnuVisInputTag_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mnuVisInputTag.Click
        ' The dialog receives the whole item collection, not just the selection, and is only
        ' opened when there is at least one row.
        If lvwList.Items.Count > 0 Then
            With New InputTag(lvwList.Items)
                .ShowDialog(Me)
            End With
        End If
    End Sub

    Private Sub chListMenu_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles chListMenu.Popup
        Dim bol As Boolean
        ' The row-related context items are enabled only when rows are selected and mnuEncodeStart
        ' is enabled.
        If lvwList.SelectedItems.Count > 0 Then
            If mnuEncodeStart.Enabled = True Then
                bol = True
            Else
                bol = False
            End If
        Else
            bol = False
        End If
        With chDeleteItem
            .Enabled = bol
        End With
        With chResetStatus
            .Enabled = bol
        End With
        With chSetFileNameFromTag
            .Enabled = bol
        End With
        With chPlayerPlay
            .Enabled = bol
        End With
        With chEncodeOneItem
            .Enabled = bol
        End With
    End Sub

    Private Sub lvwList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles lvwList.DoubleClick
        ' Double-click plays only while the player menu is enabled and a row is selected.
        If mnuPlayer.Enabled And lvwList.SelectedItems.Count > 0 Then
            PlayerPlay(sender, e)
        End If
    End Sub
    Private Sub mnuItemSelUp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuItemSelUp.Click
        If lvwList.Items.Count > 0 Then
            If lvwList.SelectedIndices.Count > 0 Then
                ' Uses the first selected index; with rows 2 and 4 selected, the selection
                ' collapses to row 1 alone. At row 0 nothing changes.
                Dim ind As Integer = lvwList.SelectedIndices(0)
                If ind > 0 Then
                    mnuItemUnselAll_Click(sender, e)
                    lvwList.Items(ind - 1).Selected = True
                End If
            Else
                Try
                    ' With no selection, picks the row at client point (5,5), the top visible row.
                    ' If no row is there, GetItemAt returns Nothing and the resulting exception is
                    ' swallowed.
                    lvwList.GetItemAt(5, 5).Selected = True
                Catch
                End Try
            End If
        End If
    End Sub

    Private Sub mnuItemSelBottom_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuItemSelBottom.Click
        If lvwList.Items.Count > 0 Then
            If lvwList.SelectedIndices.Count > 0 Then
                Dim ind As Integer = lvwList.SelectedIndices(0)
                ' Moves the selection one row down from the first selected row; on the last row
                ' nothing changes.
                If ind < lvwList.Items.Count - 1 Then
                    mnuItemUnselAll_Click(sender, e)
                    lvwList.Items(ind + 1).Selected = True
                End If
            Else
                Try
                    lvwList.GetItemAt(5, 5).Selected = True
                Catch
                End Try
            End If
        End If
    End Sub
    Private Sub frmMain_KeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Forms.KeyEventArgs)
        ' Alt+Up/Down moves the selection. The Alt+arrow, Enter, Insert and Delete player
        ' shortcuts fire only while the matching menu items are enabled, so they follow the menu's
        ' state.
        If e.Alt = True And e.KeyCode = Keys.Down Then
            mnuItemSelBottom_Click(sender, e)
        End If
        If e.Alt = True And e.KeyCode = Keys.Up Then
            mnuItemSelUp_Click(sender, e)
        End If

        If e.Alt = True And e.KeyCode = Keys.Left And mnuPlayer.Enabled And mnuPlayerPrevious.Enabled Then
            PlayerPrev(mnuPlayerPrevious, e)
        End If
        If e.Alt = True And e.KeyCode = Keys.Right And mnuPlayer.Enabled And mnuPlayerNext.Enabled Then
            PlayerNext(mnuPlayerNext, e)
        End If
        If e.Alt = True And e.KeyCode = Keys.Enter And mnuPlayer.Enabled And mnuPlayerPlay.Enabled Then
            PlayerPlay(mnuPlayerPlay, e)
        End If
        If e.Alt = True And e.KeyCode = Keys.Insert And mnuPlayer.Enabled And mnuPlayerPause.Enabled Then
            PlayerPause(mnuPlayerPause, e)
        End If
        If e.Alt = True And e.KeyCode = Keys.Delete And mnuPlayer.Enabled And mnuPlayerStop.Enabled Then
            PlayerStop(mnuPlayerStop, e)
        End If
    End Sub

    Private Sub mnuVisLangItems_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        ' The menu item's caption is the language file name. It is saved and then loaded from the
        ' "lang" folder beside the executable.
        IniManager.Write("DATA", "LangFile", DirectCast(sender, MenuItem).Text)

        LangReaderClear()
        ' The path is joined without a separator, so GetFolderName's result must end in one; the
        ' same holds for EncodeList.dat in frmMain_Load.
        LangReaderInit(GetFolderName(Application.ExecutablePath) & "lang" & PathSepString & DirectCast(sender, MenuItem).Text)
        MessageBox.Show(LangReaderRead("Msg.EnableAfterRestart"))
    End Sub

    Private Sub mnuResetStatus_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuResetStatus.Click, chResetStatus.Click
        Dim lx As ListViewItem
        ' Puts every selected row back to the standby status text.
        If lvwList.SelectedItems.Count <= 0 Then Exit Sub
        For Each lx In lvwList.SelectedItems
            lx.SubItems(ListSubItem_Status).Text = LangReaderRead("Msg.Standby")
        Next
    End Sub

    Private Sub mnuMakeFileName_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuMakeFileName.Click, chSetFileNameFromTag.Click
        Dim x As New CreateFileNameDlg
        Dim MkFmt As String

        x.ShowDialog(Me)
        Try
            ' The dialog hands back its format through Tag. A Nothing Tag makes ToString throw,
            ' which exits, but Finally still disposes the dialog.
            MkFmt = x.Tag.ToString

        Catch
            Exit Sub
        Finally
            x.Dispose()
        End Try
        If MkFmt = "" Then Exit Sub
        If lvwList.SelectedItems.Count = 0 Then Exit Sub

        Dim it As ListViewItem
        Dim TagInfo As TagInfoManager.TagInfo
        For Each it In lvwList.SelectedItems
            ' The argument order (title, artist, album, comment, year, track, genre) must follow
            ' the TagInfo constructor, whatever order the columns have.
            TagInfo = New TagInfoManager.TagInfo( _
                    it.SubItems(ListSubItem_Title).Text, _
                    it.SubItems(ListSubItem_Artist).Text, _
                    it.SubItems(ListSubItem_Album).Text, _
                    it.SubItems(ListSubItem_Comment).Text, _
                    it.SubItems(ListSubItem_Year).Text, _
                    it.SubItems(ListSubItem_TrackNum).Text, _
                    it.SubItems(ListSubItem_Genre).Text)
            ' Only the row's display name (column 0) is rewritten from the tag fields; the input
            ' path is untouched.
            it.Text = FormatToString(MkFmt, TagInfo)
        Next
    End Sub

#End Region

#Region "Form"

    ''' <summary>
    ''' Lays out toolbar, list and side panel with 5-pixel gaps; x reserves the panel's width plus a
    ''' gap. For example, client width 800 and panel width 200 give x=205, list width 585, and panel
    ''' left 595, leaving 5 pixels at the right edge.
    ''' </summary>
    Private Sub frmMain_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim y As Integer = 0
        Dim x As Integer = 0
        If TBar.Visible Then y = TBar.Height
        If pnlBody.Visible Then x = pnlBody.Width + 5

        TBar.Location = New System.Drawing.Point(5, 0)
        lvwList.Location = New System.Drawing.Point(5, y)
        lvwList.Size = New System.Drawing.Size(ClientSize.Width - x - 10, ClientSize.Height - lvwList.Top - 5)
        pnlBody.Left = lvwList.Left + lvwList.Width + 5
        ' Ends the panel at the list's bottom edge whatever its own top is.
        pnlBody.Height = lvwList.Height - (pnlBody.Top - lvwList.Top)
        FlatTab.Location = New System.Drawing.Point(pnlBody.Left, lvwList.Top)
    End Sub

    Private Sub frmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Mutex が多重起動を制御
        Dim createdNew As Boolean = True

        ' The mutex is named after the product. A second instance started with arguments ends at
        ' once; one started without arguments keeps running.
        AppMutex = New System.Threading.Mutex(True, Application.ProductName, createdNew)
        If Not createdNew And Environment.GetCommandLineArgs.Length > 1 Then
            AppMutex.Close()
            AppMutex = Nothing
            End
        End If

        Me.Top = IniManager.ReadInteger("MainWindow", "Top", 0)
        Me.Left = IniManager.ReadInteger("MainWindow", "Left", 0)
        Me.Width = IniManager.ReadInteger("MainWindow", "Width", 640)
        Me.Height = IniManager.ReadInteger("MainWindow", "Height", 400)
        With lvwList.Columns
            ' Column order sets the sub-item indices that the ListSubItem_* constants address.
            ' Widths are read by position under "ListColums" + index, the same keys frmMain_Closed
            ' writes.
            .Add(LangReaderRead("frmMain.lvwList.FileName"), IniManager.ReadInteger("MainWindow", "ListColums0", 120), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Status"), IniManager.ReadInteger("MainWindow", "ListColums1", 80), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Format"), IniManager.ReadInteger("MainWindow", "ListColums2", 80), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Folder"), IniManager.ReadInteger("MainWindow", "ListColums3", 80), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Title"), IniManager.ReadInteger("MainWindow", "ListColums4", 60), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Artist"), IniManager.ReadInteger("MainWindow", "ListColums5", 60), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Album"), IniManager.ReadInteger("MainWindow", "ListColums6", 60), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Genre"), IniManager.ReadInteger("MainWindow", "ListColums7", 60), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Comment"), IniManager.ReadInteger("MainWindow", "ListColums8", 60), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Year"), IniManager.ReadInteger("MainWindow", "ListColums9", 60), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Track"), IniManager.ReadInteger("MainWindow", "ListColums10", 60), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Effects"), IniManager.ReadInteger("MainWindow", "ListColums11", 80), HorizontalAlignment.Left)
            .Add(LangReaderRead("frmMain.lvwList.Source"), IniManager.ReadInteger("MainWindow", "ListColums12", 60), HorizontalAlignment.Left)
        End With

        IniDataLoad()
        Dim Fi As New System.IO.FileInfo(GetFolderName(Application.ExecutablePath) & "EncodeList.dat")
        ' A leftover EncodeList.dat at startup prompts to reopen it. The file is deleted whether
        ' or not it is reopened.
        If Fi.Exists Then
            If System.Windows.Forms.MessageBox.Show(LangReaderRead("Msg.LastAppExitIrregular"), Application.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.ServiceNotification) = DialogResult.Yes Then
                OpenEncodeList(Fi.FullName)
            End If
            FileDelete(Fi.FullName)
        End If

        ' The welcome message appears once per version number, which is then stored.
        If IniManager.ReadString("DATA", "VERSION", "") <> GetVersionNumber() Then
            System.Windows.Forms.MessageBox.Show(LangReaderRead("Msg.Welcome"), "Welcome...", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.ServiceNotification)
            IniManager.Write("DATA", "VERSION", GetVersionNumber())
        End If
        Dim p As New AudioPlayerCore
        ' Only the player's volume is wanted. A failed open is ignored and Volume is read anyway,
        ' then the player is closed and released.
        Try
            p.FileOpen("C:\.wav")
        Catch
        End Try
        csVolume.Value = p.Volume
        Try
            p.Close()
        Finally
            p = Nothing
        End Try

        '実行引数にあるファイルをすべてリストビューに追加
        Dim s() As String = Environment.GetCommandLineArgs
        If s.Length > 1 Then
            Dim i As Integer
            For i = 1 To s.Length - 1
                If System.IO.File.Exists(s(i)) Then AddListItemFromFile(s(i))
            Next
            If lvwList.Items.Count >= 1 Then
                PlayerPlay(Nothing, Nothing)
            End If
        End If

        w_splash.StartClose()
        SetInfoData()
        Fi = Nothing
        w_splash = Nothing
    End Sub

    Private Sub frmMain_Closed(ByVal sender As Object, ByVal e As System.EventArgs)
        With IniManager
            ' A minimized window is saved as 0, the Normal value, so the next start does not come
            ' up minimized.
            If Me.WindowState = FormWindowState.Minimized Then
                .Write("MainWindow", "WindowState", 0)
            Else
                .Write("MainWindow", "WindowState", CInt(Me.WindowState))
            End If
            ' Bounds are saved only in Normal state, so a maximized close keeps the last normal
            ' size and position.
            If Me.WindowState = FormWindowState.Normal Then
                .Write("MainWindow", "Top", Me.Top)
                .Write("MainWindow", "Left", Me.Left)
                .Write("MainWindow", "Width", Me.Width)
                .Write("MainWindow", "Height", Me.Height)
            End If
            Dim i As Integer
            ' Widths are saved by column position, matching the keys read in frmMain_Load.
            For i = 0 To lvwList.Columns.Count - 1
                .Write("MainWindow", "ListColums" & i, lvwList.Columns(i).Width)
            Next
            .Write("DATA", "IsTabSidewindow", mnuVisSideWindowTab.Checked)
            .Write("DATA", "VisibleToolBar", mnuVisToolBar.Checked)
            .Write("DATA", "VisibleSidewindow", mnuVisSidewindow.Checked)
        End With
        Try
            ' Ends the whole process after the settings are written.
            Environment.Exit(0)
        Catch
        End Try
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim dlg As New DirectoryDialog
        ' Only an OK result replaces the folder text.
        If dlg.ShowDialog = DialogResult.OK Then
            txtFolder.Text = dlg.Selected
        End If
    End Sub

    Private Sub mnuVisToolBar_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVisToolBar.Click
        ' The list's top depends on the toolbar's visibility, so the layout is redone right after
        ' toggling.
        mnuVisToolBar.Checked = Not mnuVisToolBar.Checked
        TBar.Visible = mnuVisToolBar.Checked
        frmMain_Resize(Nothing, Nothing)
    End Sub

    Private Sub mnuVisSidewindow_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles mnuVisSidewindow.Click
        mnuVisSidewindow.Checked = Not mnuVisSidewindow.Checked
        ' The tab strip and toolbar button 5 follow the side panel's new visibility.
        pnlBody.Visible = mnuVisSidewindow.Checked
        FlatTab.Visible = pnlBody.Visible
        TBar.Buttons(5).Pushed = FlatTab.Visible
        mnuVisSideWindowTab.Checked = Not mnuVisSideWindowTab.Checked
        mnuVisSideWindowTab_Click(Nothing, Nothing)
        ' The final resize uses pnlBody.Visible to decide how much width to reserve beside the
        ' list.
        frmMain_Resize(Nothing, Nothing)
    End Sub

    Private Sub TBar_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles TBar.ButtonClick
        ' Indices 1 and 4 have no case, so clicking them does nothing. Index 5 is the button whose
        ' Pushed state mnuVisSidewindow_Click sets.
        Select Case TBar.Buttons.IndexOf(e.Button)
            Case 0 'open file
                mnuOpenFile_Click(Nothing, Nothing)
            Case 2 'execute
                mnuEncodeStart_Click(Nothing, Nothing)
            Case 3 'stop
                mnuEncodeStop_Click(Nothing, Nothing)
            Case 5 'sidewindow
                mnuVisSidewindow_Click(Nothing, Nothing)
            Case 6 'optiondialog
                mnuOptions_Click(Nothing, Nothing)
            Case 7 'Help
                mnuAbout_Click(Nothing, Nothing)
        End Select
    End Sub

    Private Sub FlatTab_TabSelectChange(ByVal index As Short) Handles FlatTab.TabSelectChange
        ' The tab index maps to this array: 0 format settings, 1 file info, 2 tags, 3 effects, 4
        ' info. An index outside 0–4 throws.
        Dim pnl() As Control = {AudioFormatSetting1, pnlFileInfo, pnlTagInfo, pnlEffect, pnlInfo}
        Dim i As Integer
        ' The chosen panel is shown first and the others hidden, leaving exactly one visible.
        pnl(index).Show()
        For i = 0 To pnl.GetUpperBound(0)
            If i <> index Then
                pnl(i).Hide()
            End If
        Next
    End Sub

#End Region
End Class
