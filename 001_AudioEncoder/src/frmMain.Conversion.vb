' Runs the conversion side of the main form. It builds list rows from files and converts one row
' at a time through AudioConverterCore, then writes tags and may delete the source file. The
' encode list can be saved to a binary file of length-prefixed records followed by a SHA-1 digest
' of those records, and loaded back from it. EncodeStarting saves that list as EncodeList.dat and
' locks the controls through SetControlEnabled before a run. EncodeEnded deletes the file, unlocks
' the controls and prunes finished rows, and EncodeFinished then runs the configured after-run
' action. Settings come from IniManager under the DATA section.
Option Explicit On 

Imports System
Imports System.IO
Imports System.Diagnostics
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Security.Cryptography
Imports System.Text

Imports kzDecoderCore
Imports elveVan

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "Variables"
    ''' <summary>
    ''' Created on demand in EncodeItemByItem and set to Nothing after each conversion, so every
    ''' item gets a fresh converter.
    ''' </summary>
    Private WithEvents AudioConv As AudioConverterCore
    Private WithEvents AudioPlayer As AudioPlayerCore
#End Region

#Region "MFC"
    Private Sub InitFlatTab()
        ' The order of the five captions sets the tab order, and each caption is read from the
        ' language file.
        FlatTab.Buttons = New String() {LangReaderRead("frmMain.Tab.Format"), _
                                        LangReaderRead("frmMain.Tab.File"), _
                                        LangReaderRead("frmMain.Tab.Tag"), _
                                        LangReaderRead("frmMain.Tab.Effects"), _
                                        LangReaderRead("frmMain.Tab.Info")}
    End Sub
    ''' <summary>
    ''' Lists the "lang" folder next to the executable and adds one menu entry per .xml file, named
    ''' after the file, all with the same click handler. Any error, such as a missing folder, is
    ''' swallowed and leaves the menu as it was.
    ''' </summary>
    Private Sub FindLangFile()
        Try
            Dim DInfo As New DirectoryInfo(GetFolderName(Application.ExecutablePath) & "lang" & PathSepString)
            Dim FInfos() As FileInfo = DInfo.GetFiles()
            If FInfos.Length > 0 Then
                Dim i As Integer
                For i = 0 To FInfos.Length - 1
                    If FInfos(i).Extension.ToLower = ".xml" Then
                        mnuVisLang.MenuItems.Add(FInfos(i).Name, New System.EventHandler(AddressOf mnuVisLangItems_Click))
                    End If
                Next
            End If
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' Index 1 to 5 runs from High down to Idle. Any other index changes nothing and still returns
    ''' True. False is returned only after a message box explains the failure.
    ''' </summary>
    Private Function SetPriority(ByVal Index As Short) As Boolean
        Try
            Dim p As Process = Process.GetCurrentProcess
            Select Case Index
                Case 1
                    p.PriorityClass = ProcessPriorityClass.High
                Case 2
                    p.PriorityClass = ProcessPriorityClass.AboveNormal
                Case 3
                    p.PriorityClass = ProcessPriorityClass.Normal
                Case 4
                    p.PriorityClass = ProcessPriorityClass.BelowNormal
                Case 5
                    p.PriorityClass = ProcessPriorityClass.Idle
            End Select
        Catch ex As System.PlatformNotSupportedException
            MessageBox.Show(LangReaderRead("Err.ThisPriorityNotSupported"))
            Return False
        Catch
            MessageBox.Show(LangReaderRead("Err.SetPriority"))
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Converts one list row. It returns an empty string on success, otherwise the text also
    ''' written to the row's Status column. The order is: stop playback, make sure the output folder
    ''' exists, check that the row text is a bare file name, convert, wait for the output to be
    ''' released, write tags, then optionally delete the source.
    ''' </summary>
    Private Function EncodeItemByItem(ByRef Item As ListViewItem) As String
        If Not (AudioPlayer Is Nothing) Then
            PlayerStop(Nothing, Nothing)
        End If
        If IsNothing(AudioConv) Then
            AudioConv = New AudioConverterCore
        End If
        EncodingListIndex = Item.Index
        Dim OutDir As String = Item.SubItems(ListSubItem_OutputFolder).Text
        Dim OutFile As String
        Dim TgMng As TagInfoManager
        Dim TgInfo As TagInfoManager.TagInfo
        Dim n$, msg$
        Dim Ex As Exception

        Try
            ' The separator is appended so the row text can be joined on directly. An empty output
            ' folder makes Substring throw, and the Catch reports that exception's message as the
            ' status.
            If OutDir.Substring(Len(OutDir) - 1, 1) <> PathSepString Then
                OutDir &= PathSepString
            End If
            Dim dinfo As New DirectoryInfo(OutDir)
            If Not dinfo.Exists Then
                dinfo.Create()
            End If
        Catch Ex
            Item.SubItems(ListSubItem_Status).Text = Ex.Message
            Return Ex.Message
        End Try

        Try
            ' The row text becomes the output file name, so any separator would place the file
            ' outside OutDir. Both slash forms are tested on every platform. The message-less
            ' exceptions all end in the Err.WrongPath status.
            If Item.Text.IndexOf(Path.DirectorySeparatorChar) >= 0 Then Throw New Exception
            If Item.Text.IndexOf("\") >= 0 Then Throw New Exception
            If Item.Text.IndexOf("/") >= 0 Then Throw New Exception
            Dim c As Char
            For Each c In Item.Text
                If Array.IndexOf(Path.InvalidPathChars, c) >= 0 Then Throw New Exception
            Next
        Catch
            Item.SubItems(ListSubItem_Status).Text = LangReaderRead("Err.WrongPath")
            Return LangReaderRead("Err.WrongPath")
        End Try


        TgInfo = New TagInfoManager.TagInfo(Item.SubItems(ListSubItem_Title).Text, _
                                            Item.SubItems(ListSubItem_Artist).Text, _
                                            Item.SubItems(ListSubItem_Album).Text, _
                                            Item.SubItems(ListSubItem_Comment).Text, _
                                            Item.SubItems(ListSubItem_Year).Text, _
                                            Item.SubItems(ListSubItem_TrackNum).Text, _
                                            Item.SubItems(ListSubItem_Genre).Text)

        ' The result is compared with localized texts: Msg.StopByUser means the user stopped,
        ' Msg.Comp means success, and any other text is treated as an error message.
        n = AudioConv.AudioConvert(Item.SubItems(ListSubItem_InputFile).Text, _
                                    OutDir & Item.Text, _
                                    Item.SubItems(ListSubItem_OutFormat).Text, _
                                    Item.SubItems(ListSubItem_Effect).Text)

        ' The name actually written is taken from the converter, so it must be read before
        ' AudioConv is released.
        OutFile = AudioConv.OutputFileName
        AudioConv = Nothing

        If n = LangReaderRead("Msg.StopByUser") Then
            Item.SubItems(ListSubItem_Status).Text = n
            Return n
        ElseIf n = LangReaderRead("Msg.Comp") Then
            Item.SubItems(ListSubItem_Status).Text = "waiting..."
            Application.DoEvents()
            ' Tag writing needs the output file free. This waits briefly and then goes on whether
            ' or not the file was freed.
            WaitToWhenFileIsFree(OutFile)
            msg = ""
            Item.SubItems(ListSubItem_Status).Text = LangReaderRead("Msg.WritingTag")
            Application.DoEvents()
            Try
                TgMng = New TagInfoManager(OutFile)
                TgMng.WriteTagInfo(TgInfo)
                TgMng = Nothing
            Catch
                ' A tag failure does not change the return value. The status becomes Msg.Comp
                ' followed by the error in parentheses, and the source file is kept.
                msg = "(" & LangReaderRead("Err.WritingTag") & ")"
                Console.WriteLine(Err.Description)
                Console.WriteLine(OutFile)
            Finally
                Item.SubItems(ListSubItem_Status).Text = LangReaderRead("Msg.Comp") & msg

                If msg = "" Then

                    Dim FWItem As Boolean = IniManager.ReadBoolean("DATA", "FinishedDeleteFile", False)
                    Dim ForceDelete As Boolean = IniManager.ReadBoolean("DATA", "ForceDelete", False)
                    Dim InFile As String = Item.SubItems(ListSubItem_InputFile).Text
                    ' The case-insensitive check keeps the source when the output replaced it in
                    ' place, for example in.mp3 written as IN.MP3.
                    If (FWItem) And (Not InFile.ToLower.Equals(OutFile.ToLower)) Then
                        Try
                            ' A read-only source is deleted only when ForceDelete is set; Exit Try
                            ' skips the delete otherwise. Delete errors are ignored.
                            If CBool(File.GetAttributes(InFile) And FileAttributes.ReadOnly) Then
                                If Not ForceDelete Then Exit Try
                                FileDelete(InFile)
                            Else
                                FileDelete(InFile)
                            End If
                        Catch
                        End Try
                    End If

                End If

            End Try
        Else
            Item.SubItems(ListSubItem_Status).Text = n
            Return n
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Rows are collected first and added with a single AddRange. For more than 20 names the form
    ''' is disabled while they are built, and DoEvents after every 20th row keeps the window
    ''' painting.
    ''' </summary>
    Private Sub OpenFileNames(ByVal FileNames() As String)
        Dim Base As String = Text
        Dim i As Integer
        Dim s As String
        Dim fi As FileInfo
        Dim OldCount As Integer = lvwList.Items.Count
        ' Sized for every name and trimmed to n afterwards. Blank names, missing files and files
        ' that throw leave their slots unused.
        Dim LVI(FileNames.Length - 1) As ListViewItem
        Dim n As Integer = 0
        If FileNames.Length > 20 Then Enabled = False
        For Each s In FileNames
            ' i counts skipped names too, so the title shows the position in the input, such as
            ' "(3/50)".
            i += 1
            If s <> "" Then
                Try
                    fi = New FileInfo(s)
                    If fi.Exists = True Then
                        Text = Base & " " & LangReaderRead("Msg.AddFiles") & "(" & i & "/" & FileNames.Length & ")"
                        LVI(n) = New ListViewItem(GetFileTitle(s, True))
                        AddListItemFromFile(s, LVI(n))
                        n += 1
                        If n Mod 20 = 0 Then Application.DoEvents()
                    End If
                Catch ex As Exception
                    Console.WriteLine(ex.Message)
                End Try
                fi = Nothing
            End If
        Next s
        ' With no row built, n - 1 is -1, which leaves an empty array, and AddRange adds nothing.
        ReDim Preserve LVI(n - 1)
        lvwList.Items.AddRange(LVI)
        Enabled = True
        Text = Base
        ' Selection moves to the first new row. If the list held 5 rows, that is index 5.
        If lvwList.Items.Count > OldCount Then
            mnuItemUnselAll_Click(Nothing, Nothing)
            lvwList.Items.Item(OldCount).Selected = True
            lvwList.Items.Item(OldCount).EnsureVisible()
        End If
    End Sub
    ''' <summary>
    ''' Reads a list written by SaveEncodeList. The last 20 bytes are the stored SHA-1 digest. The
    ''' file is cut to exclude them so the hash covers only the records, which changes the file on
    ''' disk during the check.
    ''' </summary>
    Public Sub OpenEncodeList(ByVal Path As String)
        Dim fs As New FileStream(Path, FileMode.Open)
        Dim i As Integer
        Dim SumCountA As Integer = 0
        Dim LVI As ListViewItem
        Dim Pos As Integer = 1

        Dim SHA1 As New SHA1Managed
        fs.Seek(-20, SeekOrigin.End)
        Dim fb(19) As Byte
        fs.Read(fb, 0, fb.Length)
        fs.SetLength(fs.Length - 20)
        fs.Position = 0
        Dim th() As Byte = SHA1.ComputeHash(fs)
        fs.Close()
        fs = Nothing
        ' A single differing byte rejects the whole list, and no item is added; the digest cut
        ' off above is put back so the file stays as it was.
        For i = 0 To fb.GetUpperBound(0)
            If fb(i) <> th(i) Then
                fs = New FileStream(Path, FileMode.Append) : fs.Write(fb, 0, fb.Length) : fs.Close()
                MessageBox.Show(LangReaderRead("Err.BrokenEncList"))
                Exit Sub
            End If
        Next
        fb = Nothing
        SHA1.Clear()
        SHA1 = Nothing

        ' New rows start at this index, and it is selected after loading.
        SumCountA = lvwList.Items.Count
        Dim n As Integer = FreeFile()
        FileOpen(n, Path, OpenMode.Binary)

        ' Each record is a 2-byte length followed by that many bytes of fields joined by NUL, one
        ' field per list column. Positions are 1-based. For example, the record "a", NUL, "b" at
        ' Pos 1 has Size 3, its text sits at 3 to 5, and the next record starts at 6. A list saved
        ' with no items has no records.
        Do While (Pos + 1) < LOF(n)
            Dim Size As Short
            Dim tp As String
            ' FileGet reads the 2-byte Short at Pos, and the bytes after it are read into an array
            ' of exactly that size.
            FileGet(n, Size, Pos)
            Pos += 2
            Dim tb(Size - 1) As Byte
            FileGet(n, tb, Pos)
            tp = System.Text.Encoding.Default.GetString(tb)
            Dim Strs() As String = Split(tp, vbNullChar)
            LVI = New ListViewItem()
            ' The first field is the row text (the output file name), and the rest become subitems
            ' in column order.
            LVI.Text = Strs(0)
            For i = 1 To Strs.GetUpperBound(0)
                LVI.SubItems.Add(Strs(i))
            Next
            lvwList.Items.Add(LVI)
            Pos += Size
        Loop

        ' With no position given, the digest is written where reading stopped, which is the end of
        ' the last record or the start of an empty file. This restores the 20 bytes cut off during
        ' the check.
        FilePut(n, th)

        FileClose(n)

        mnuItemUnselAll_Click(Nothing, Nothing)
        If lvwList.Items.Count > SumCountA Then lvwList.Items(SumCountA).Selected = True
    End Sub
    ''' <summary>
    ''' Rebuilds the file from scratch. A failed Kill, for example when no file exists, is ignored.
    ''' </summary>
    Public Sub SaveEncodeList(ByVal Path As String)
        Dim n As Integer = FreeFile()
        Try : Kill(Path) : Catch : End Try
        FileOpen(n, Path, OpenMode.Binary)
        Dim LVI As ListViewItem
        Dim s$
        Dim i As Integer
        For Each LVI In lvwList.Items
            s = ""
            ' Every column contributes one field, and the trailing NUL is then removed, so a row
            ' with fields "a" and "b" becomes "a", NUL, "b".
            For i = 0 To lvwList.Columns.Count - 1
                s &= LVI.SubItems(i).Text & vbNullChar
            Next
            s = Mid(s, 1, Len(s) - 1)
            ' The prefix is the byte count of the text in the default encoding, and the text is
            ' written as those same bytes, so the two always match. CShort limits one record to
            ' 32767 bytes and overflows above that.
            FilePut(n, CShort(System.Text.Encoding.Default.GetByteCount(s)), LOF(n) + 1)
            FilePut(n, System.Text.Encoding.Default.GetBytes(s), LOF(n) + 1)
        Next

        FileClose(n)

        ' The digest covers every byte written so far and is appended as the final 20 bytes, which
        ' is the layout OpenEncodeList checks.
        Dim SHA1 As New SHA1Managed

        Dim fs As New FileStream(Path, FileMode.Open)
        Dim ba() As Byte = SHA1.ComputeHash(fs)
        fs.Seek(0, SeekOrigin.End)
        fs.Write(ba, 0, ba.Length)
        fs.Close()
        fs = Nothing
    End Sub

    ''' <summary>
    ''' Text between a pair of $ forms a group, and the whole group is dropped when every
    ''' placeholder in it is empty. For example, "$%TRACKNO% - $%TITLE%" with title "Song" gives
    ''' "Song" when the track is empty and "01 - Song" when it is "01".
    ''' </summary>
    Private Function FormatToString(ByVal FormatString As String, ByVal Tag As TagInfoManager.TagInfo) As String
        ' ファイル名の置き換えに使う書式列(変換前)を解析して、
        ' %(書式変換記号)%で囲まれた文字列とそうでない文字列に分けて分離して、
        ' 前者の場合はタグマネージャクラスの該当する値に置き換え、
        ' 後者の場合はそのままにし、文字列配列に格納します。
        If Tag.Album Is Nothing Then Tag.Album = ""
        ' Unset tags become empty strings so every Replace and comparison below works on real
        ' text.
        If Tag.Artist Is Nothing Then Tag.Artist = ""
        If Tag.Comment Is Nothing Then Tag.Comment = ""
        If Tag.Genre Is Nothing Then Tag.Genre = ""
        If Tag.Title Is Nothing Then Tag.Title = ""
        If Tag.TrackNo Is Nothing Then Tag.TrackNo = ""
        If Tag.Year Is Nothing Then Tag.Year = ""

        ' rem -----------------------------------
        ' 文字列を解析する部分です。
        Dim OpPos As Integer = -1
        Dim StPos As Integer = 0
        ' The first slot is never filled. It joins as an empty string and becomes "" in the second
        ' loop.
        Dim Splits(0) As String
        Dim i As Integer
        For i = 0 To FormatString.Length - 1
            If FormatString.Substring(i, 1) = "$" Then
                ' A $ outside a group ends the literal run before it and opens a group. A $ inside
                ' a group closes it, and the group keeps both $ signs.
                If OpPos = -1 Then
                    If StPos < i Then
                        ReDim Preserve Splits(Splits.GetUpperBound(0) + 1)
                        If OpPos = -1 Then OpPos = 0
                        Splits(Splits.GetUpperBound(0)) = FormatString.Substring(StPos, i - StPos)
                    End If
                    OpPos = i
                Else
                    ReDim Preserve Splits(Splits.GetUpperBound(0) + 1)
                    Splits(Splits.GetUpperBound(0)) = FormatString.Substring(OpPos, i - OpPos + 1)
                    StPos = i + 1
                    OpPos = -1
                End If
            End If
        Next i
        ' Text after the last closing $, including an unclosed $ and everything after it, becomes
        ' a final segment. The cut point is the total length of the segments so far.
        If String.Join("", Splits).Length < FormatString.Length Then
            ReDim Preserve Splits(Splits.GetUpperBound(0) + 1)
            Splits(Splits.GetUpperBound(0)) = FormatString.Substring(String.Join("", Splits).Length)
        End If

        ' rem -----------------------------------
        ' 文字列を解析して、タグマネージャから該当する情報があれば置き換えます。
        ' ない場合はブランク文字に置き換えます。
        Dim SplitsReplaced(Splits.GetUpperBound(0)) As String
        For i = 0 To Splits.GetUpperBound(0)
            If Not Splits(i) Is Nothing Then
                ' タグマネージャクラスの値にする場合
                SplitsReplaced(i) = Splits(i).Replace("%TITLE%", Tag.Title).Replace("%ARTIST%", Tag.Artist).Replace("%ALBUM%", Tag.Album).Replace("%GENRE%", Tag.Genre).Replace("%TRACKNO%", Tag.TrackNo).Replace("%YEAR%", Tag.Year).Replace("%COMMENT%", Tag.Comment)
            End If
        Next i
        For i = 0 To SplitsReplaced.GetUpperBound(0)
            If Not Splits(i) Is Nothing Then
                ' すべての変換用分字が空文字に置き換えられた場合の文字列を、ブランク文字に置き換えます。
                If SplitsReplaced(i) = Splits(i).Replace("%TITLE%", "").Replace("%ARTIST%", "").Replace("%ALBUM%", "").Replace("%GENRE%", "").Replace("%TRACKNO%", "").Replace("%YEAR%", "").Replace("%COMMENT%", "") Then
                    If SplitsReplaced(i) <> Splits(i) Then
                        SplitsReplaced(i) = ""
                    End If
                End If
                ' The $ markers are removed from every kept segment, so an unmatched $ disappears
                ' from the result as well.
                SplitsReplaced(i) = SplitsReplaced(i).Replace("$", "")
            Else
                SplitsReplaced(i) = ""
            End If
        Next i
        ' rem -----------------------------------
        ' 重要なのは、解析された結果、タグマネージャから該当する情報が得られた項目を除いて、
        ' すべて空文字に置き換えられた場合、各中の文字はブランクに変換されなければならす、
        ' そうでない場合はブランクに変換しなくてもよいことです。
        ' それを行うのがこのコードです。 
        ' rem -----------------------------------
        Return String.Join("", SplitsReplaced)
    End Function

    Public Sub IniDataLoad()
        ' Colours are stored as ARGB integers. The side panel and the selected tab read the same
        ' SideBgColor and SideForeColor keys and defaults.
        lvwList.BackColor = Color.FromArgb(IniManager.ReadInteger("DATA", "ListBgColor", Color.White.ToArgb))
        lvwList.ForeColor = Color.FromArgb(IniManager.ReadInteger("DATA", "ListForeColor", Color.Black.ToArgb))
        pnlBody.BackColor = Color.FromArgb(IniManager.ReadInteger("DATA", "SideBgColor", -7091713))
        pnlBody.ForeColor = Color.FromArgb(IniManager.ReadInteger("DATA", "SideForeColor", Color.Black.ToArgb))

        FlatTab.SelectTabBgColor = Color.FromArgb(IniManager.ReadInteger("DATA", "SideBgColor", -7091713))
        FlatTab.SelectTabFontColor = Color.FromArgb(IniManager.ReadInteger("DATA", "SideForeColor", Color.Black.ToArgb))

        mnuVisSidewindow.Checked = Not (IniManager.ReadBoolean("DATA", "VisibleSidewindow", True))
        mnuVisToolBar.Checked = Not (IniManager.ReadBoolean("DATA", "VisibleToolbar", True))
        mnuVisSidewindow_Click(Nothing, Nothing)
        mnuVisToolBar_Click(Nothing, Nothing)

        FlatTab.Visible = IniManager.ReadBoolean("DATA", "IsTabSidewindow", True)
        mnuVisSideWindowTab.Checked = FlatTab.Visible

        BuildSidewindow()
    End Sub

    ''' <summary>
    ''' Tries to open the file exclusively up to 10 times, 50 ms apart. The handle is closed
    ''' straight away, so this only tests the lock. If the file stays locked, the method returns
    ''' without error.
    ''' </summary>
    Private Sub WaitToWhenFileIsFree(ByVal Path As String)
        Dim n As Integer
        Dim i As Integer = 1
        Do
            n = FreeFile()
            Try
                FileOpen(n, Path, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.LockReadWrite)
            Catch
                FileClose(n)
                n = -1
            End Try
            If n >= 0 Then Exit Do
            Threading.Thread.Sleep(50)
            Application.DoEvents()
            i += 1
        Loop While i <= 10
        If n >= 0 Then
            FileClose(n)
        End If
    End Sub

    ''' <summary>
    ''' True is the idle state. Stop in the menu and toolbar takes the opposite value, so during a
    ''' run Stop is the only action left available.
    ''' </summary>
    Private Sub SetControlEnabled(ByVal Enabled As Boolean)
        mnuPlayer.Enabled = Enabled
        pnlPlayer.Visible = Enabled
        mnuEncodeStart.Enabled = Enabled
        mnuEncodeStop.Enabled = Not Enabled
        mnuEncodeOneItem.Enabled = Enabled
        mnuFile.Enabled = Enabled
        mnuPlay.Enabled = Enabled
        mnuDelConvertedItem.Enabled = Enabled
        mnuItemDel.Enabled = Enabled
        mnuItemDelAll.Enabled = Enabled
        mnuMakeFileName.Enabled = Enabled
        mnuResetStatus.Enabled = Enabled
        mnuOptions.Enabled = Enabled
        mnuAbout.Enabled = Enabled
        chDeleteItem.Enabled = Enabled
        chDeleteAllItem.Enabled = Enabled
        chEncodeOneItem.Enabled = Enabled
        chResetStatus.Enabled = Enabled
        chSetFileNameFromTag.Enabled = Enabled
        chPlayerPlay.Enabled = Enabled
        btnOpen.Enabled = Enabled
        btnStart.Enabled = Enabled
        btnStop.Enabled = Not Enabled
        btnOptions.Enabled = Enabled
        btnAbout.Enabled = Enabled
        lvwList.AllowDrop = Enabled
    End Sub

    ''' <summary>
    ''' Locks the controls, resets the progress display and places the progress panel at the bottom
    ''' of the body panel. The current list is saved as EncodeList.dat next to the executable, and
    ''' EncodeEnded deletes it.
    ''' </summary>
    Private Sub EncodeStarting()
        SetControlEnabled(False)
        lblConvStatus.Text = ""
        pbConvProg.Value = 0
        pbTotal.Value = 0
        lblTotal.Text = ""
        pnlProgress.Top = pnlBody.Height - pnlProgress.Height
        pnlProgress.Left = 0
        pnlProgress.Show()
        pnlProgress.BringToFront()
        SaveEncodeList(GetFolderName(Application.ExecutablePath) & "EncodeList.dat")
        GC.Collect(GC.MaxGeneration)
    End Sub

    Private Sub EncodeEnded()
        ' Resume Next lets every cleanup step run even if an earlier one fails.
        On Error Resume Next
        Dim DelFile, ForceDelete As Boolean
        Dim DelItem As Boolean = IniManager.ReadBoolean("DATA", "FinishedDeleteItem", False)
        DelFile = IniManager.ReadBoolean("DATA", "FinishedDeleteFile", False)
        ForceDelete = IniManager.ReadBoolean("DATA", "ForceDelete", False)
        FileDelete(GetFolderName(Application.ExecutablePath) & "EncodeList.dat")
        Text = "AudioEncoder " & GetVersionNumber()
        SetControlEnabled(True)
        If DelItem Or DelFile Then
            Dim LVI As ListViewItem
            ' A copy of the rows: Mono's Items enumerator skips the row after one removed.
            For Each LVI In New ArrayList(lvwList.Items)
                ' Only rows whose status is exactly Msg.Comp are removed. A row that shows a tag
                ' error in parentheses after it stays in the list.
                If LVI.SubItems(ListSubItem_Status).Text = LangReaderRead("Msg.Comp") Then
                    If DelItem Then
                        lvwList.Items.Remove(LVI)
                    End If
                End If
            Next
        End If
        pnlProgress.Visible = False
        GC.Collect(GC.MaxGeneration)
    End Sub

    ''' <summary>
    ''' The normal end of a run: cleanup first, then the configured after-run action.
    ''' </summary>
    Private Sub EncodeFinished()
        EncodeEnded()
        RunAction()
    End Sub

    Private Sub RunAction()
        On Error Resume Next
        ' Action values: 0 does nothing, 1 shows a completion message (the default), 2 starts the
        ' program in RunAppPath, 3 offers a shutdown, and 4 closes the form.
        Select Case IniManager.ReadInteger("DATA", "Action", 1)
            Case 0
            Case 1
                MessageBox.Show(LangReaderRead("Msg.Comp"), "", MessageBoxButtons.OK, MessageBoxIcon.Information, MessageBoxDefaultButton.Button1, MessageBoxOptions.ServiceNotification)
            Case 2
                Process.Start(IniManager.ReadString("DATA", "RunAppPath", ""))
            Case 3
                Dim Btns() As String = {LangReaderRead("OKButton"), LangReaderRead("CancelButton")}
                Dim Dlg As MsgDlg
                Dlg = New MsgDlg("AudioEncoder", LangReaderRead("Msg.Shutdown"), Btns, 0, 10000)
                Dlg.ShowDialog()
                ' The dialog's Tag holds the caption of the button chosen, so the shutdown runs
                ' only when it matches the OK caption.
                If Dlg.Tag = Btns(0) Then
                    WindowsShutDown(EWX_SHUTDOWN Or EWX_FORCE Or EWX_POWEROFF)
                End If
                Dlg.Dispose()
                Dlg = Nothing
            Case 4
                Close()
        End Select
    End Sub

    ''' <summary>
    ''' ExitWindowsEx needs the shutdown privilege enabled on the process token. The token is
    ''' therefore opened and adjusted first, using the LUID found for SE_SHUTDOWN_NAME.
    ''' </summary>
    Public Sub WindowsShutDown(ByVal ShutDownType As Short)
        Dim h As Integer = frmMain.GetCurrentProcess
        Dim token, RetLen As Integer
        Dim ret As Integer = OpenProcessToken(h, TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY, token)
        Dim LUID As tagLUID
        Dim tp, tpPrev As TOKEN_PRIVILEGES
        ret = LookupPrivilegeValue(Nothing, frmMain.SE_SHUTDOWN_NAME, LUID)
        tp.PrivilegeCount = 1
        tp.Privileges.Luid = LUID
        tp.Privileges.Attributes = SE_PRIVILEGE_ENABLED
        ret = AdjustTokenPrivileges(token, 0, tp, Len(tpPrev), tpPrev, RetLen)
        ret = ExitWindowsEx(ShutDownType, 0)
    End Sub
#End Region
End Class
