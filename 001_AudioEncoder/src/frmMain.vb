' Declares the main window's Windows Forms side: the entry point that runs frmMain, the Dispose
' override, the toolbar, menu, player, tag and progress controls, and the fields that follow list
' rows being encoded or played. It also declares user32, kernel32 and advapi32 functions with the
' constants a process needs to enable SeShutdownPrivilege on its own token before calling
' ExitWindowsEx. The ListSubItem constants fix the column index of each value kept in a list row,
' so every reader and writer of lvwList rows must use the same numbers.
Imports kzDecoderCore
Imports elveVan

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region "初期化＆破棄"

    Private w_splash As Splash

    ''' <summary>
    ''' Windows Forms controls, common dialogs, the clipboard and OLE drag and drop need a
    ''' single-threaded apartment, so the attribute has to stay on the entry point.
    ''' </summary>
    <System.STAThread()> _
    Public Shared Sub Main()
        ' Application.Run shows the form and pumps messages, returning only after that form
        ' closes, so anything placed after it runs at application exit.
        System.Windows.Forms.Application.Run(New frmMain())
    End Sub

    'Form は、コンポーネント一覧に後処理を実行するために dispose をオーバーライドします。
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' PublicModule.LangReaderClear runs on every call, whether disposing is True or False, and
        ' before the components are released; the finalizer path reaches it with disposing False.
        PublicModule.LangReaderClear()
        ' Components are disposed only on the Dispose() path, not from the finalizer, because
        ' managed objects may already be finalized then; the Nothing check covers a form with no
        ' designer components.
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        ' The base call comes last so the form's window handle and child controls are torn down
        ' after this class's own cleanup.
        MyBase.Dispose(disposing)
    End Sub

    'Windows フォーム デザイナで必要です。
    Private components As System.ComponentModel.IContainer

    'メモ: 以下のプロシージャは Windows フォーム デザイナで必要です。
    'Windows フォーム デザイナを使用して変更できます。  
    'コード エディタを使って変更しないでください。
    Friend WithEvents TBar As System.Windows.Forms.ToolBar
    Friend WithEvents chOpenMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents btnOpen As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnStart As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnStop As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSepa1 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSepa2 As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnOptions As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnAbout As System.Windows.Forms.ToolBarButton
    Friend WithEvents btnSideWindow As System.Windows.Forms.ToolBarButton
#End Region

#Region "Win32API"

    Dim bChangeSubItem As Boolean
    Dim ControlEnter As Boolean

    ''' <summary>
    ''' ExitWindowsEx takes the EWX flags below; a shutdown, reboot or power-off request fails
    ''' unless the process has first enabled SeShutdownPrivilege in its token through
    ''' OpenProcessToken, LookupPrivilegeValue and AdjustTokenPrivileges, in that order.
    ''' </summary>
    Public Declare Function ExitWindowsEx Lib "user32.dll" (ByVal uFlags As Integer, ByVal dwReserved As Integer) As Integer
    ''' <summary>
    ''' Returns a pseudo-handle for the calling process, which needs no CloseHandle and can go
    ''' straight into OpenProcessToken.
    ''' </summary>
    Public Declare Function GetCurrentProcess Lib "kernel32.dll" () As Integer
    ''' <summary>
    ''' DesiredAccess is a bit mask; TOKEN_ADJUST_PRIVILEGES Or TOKEN_QUERY gives 32 + 8 = 40,
    ''' enough to change privileges and read the previous state. The token handle comes back through
    ''' the ByRef argument.
    ''' </summary>
    Public Declare Function OpenProcessToken Lib "advapi32.dll" (ByVal ProcessHandle As Integer, ByVal DesiredAccess As Integer, ByRef TokenHandle As Integer) As Integer
    ''' <summary>
    ''' A nonzero return does not prove the privilege was granted; Windows reports
    ''' ERROR_NOT_ALL_ASSIGNED through the last error, which Declare statements keep for
    ''' Marshal.GetLastWin32Error.
    ''' </summary>
    Public Declare Function AdjustTokenPrivileges Lib "advapi32.dll" (ByVal TokenHandle As Integer, ByVal DisableAllPrivileges As Integer, ByRef NewState As TOKEN_PRIVILEGES, ByVal BufferLength As Integer, ByRef PreviousState As TOKEN_PRIVILEGES, ByRef ReturnLength As Integer) As Integer
    ''' <summary>
    ''' Because of the A alias, the privilege name is passed as an ANSI string. Declare without a
    ''' charset modifier marshals strings as ANSI, which matches it. The system name is passed in
    ''' only, so Nothing reaches it as a null pointer under Mono too.
    ''' </summary>
    Public Declare Function LookupPrivilegeValue Lib "advapi32.dll" Alias "LookupPrivilegeValueA" (<Runtime.InteropServices.MarshalAs(Runtime.InteropServices.UnmanagedType.LPStr)> ByVal lpSystemName As String, ByVal lpName As String, ByRef lpLuid As tagLUID) As Integer

    ''' <summary>
    ''' The EWX values are bit flags: LOGOFF is 0, so it is what remains when no action bit is set,
    ''' and a modifier is ORed onto an action, for example EWX_SHUTDOWN Or EWX_FORCE = 1 + 4 = 5, or
    ''' EWX_REBOOT Or EWX_FORCEIFHUNG = 2 + 16 = 18.
    ''' </summary>
    Public Const EWX_LOGOFF As Short = 0
    Public Const EWX_SHUTDOWN As Short = 1
    Public Const EWX_REBOOT As Short = 2
    ''' <summary>
    ''' FORCE closes applications without waiting for them to answer, so unsaved data in other
    ''' programs can be lost; FORCEIFHUNG forces only those that stop responding.
    ''' </summary>
    Public Const EWX_FORCE As Short = 4
    Public Const EWX_POWEROFF As Short = 8
    Public Const EWX_FORCEIFHUNG As Short = 16


    ''' <summary>
    ''' Token access rights for OpenProcessToken; each is a single bit, so they combine with Or
    ''' without overlapping.
    ''' </summary>
    Public Const TOKEN_QUERY As Short = 8
    Public Const TOKEN_ADJUST_PRIVILEGES As Short = 32
    ''' <summary>
    ''' Process access rights, also single bits (64 and 512), combinable the same way.
    ''' </summary>
    Private Const PROCESS_DUP_HANDLE As Short = 64
    Private Const PROCESS_SET_INFORMATION As Short = 512
    ''' <summary>
    ''' The privilege name handed to LookupPrivilegeValue to obtain the LUID that
    ''' AdjustTokenPrivileges then enables.
    ''' </summary>
    Public Const SE_SHUTDOWN_NAME As String = "SeShutdownPrivilege"
    ''' <summary>
    ''' Goes in the attributes of the TOKEN_PRIVILEGES entry to switch the privilege on; an entry
    ''' whose attributes are 0 switches it off instead.
    ''' </summary>
    Public Const SE_PRIVILEGE_ENABLED As Short = &H2

#End Region

    ''' <summary>
    ''' Assigning a different object to a WithEvents field detaches the Handles-clause handlers from
    ''' the old instance and attaches them to the new one, so a control swapped through its field
    ''' keeps its handlers, while one created without the field gets none.
    ''' </summary>
    Friend WithEvents FlatTab As FlatTabHeader
    Friend WithEvents btnPlayerNext As System.Windows.Forms.Button
    Friend WithEvents AudioFormatSetting1 As AudioFormatSetting
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents mnuVisToolBar As System.Windows.Forms.MenuItem
    Friend WithEvents pnlTagInfo As System.Windows.Forms.Panel
    ''' <summary>
    ''' System.Timers.Timer raises Elapsed on a thread-pool thread unless SynchronizingObject is set
    ''' to a control, so handlers that touch controls need that property or Invoke.
    ''' </summary>
    Friend WithEvents Timer1 As System.Timers.Timer
    Friend WithEvents mnuVisSidewindow As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem18 As System.Windows.Forms.MenuItem
    Friend WithEvents pnlEffect As System.Windows.Forms.Panel
    Friend WithEvents txtYear As System.Windows.Forms.TextBox
    Friend WithEvents pnlFileInfo As System.Windows.Forms.Panel
    Friend WithEvents MenuItem16 As System.Windows.Forms.MenuItem
    Friend WithEvents txtAlbum As System.Windows.Forms.TextBox
    Friend WithEvents btnPlayerPlay As System.Windows.Forms.Button
    Friend WithEvents mnuOpenFile As System.Windows.Forms.MenuItem
    Friend WithEvents lblPlayingTime As System.Windows.Forms.Label
    Friend WithEvents MenuItem9 As System.Windows.Forms.MenuItem
    Friend WithEvents txtFileName As System.Windows.Forms.TextBox
    Friend WithEvents txtArtist As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem5 As System.Windows.Forms.MenuItem
    Friend WithEvents txtFolder As System.Windows.Forms.TextBox
    Friend WithEvents cbGenre As System.Windows.Forms.ComboBox
    Friend WithEvents MenuItem4 As System.Windows.Forms.MenuItem
    Friend WithEvents txtComment As System.Windows.Forms.TextBox
    Friend WithEvents txtTitle As System.Windows.Forms.TextBox
    Friend WithEvents chkNormalize As System.Windows.Forms.CheckBox
    Friend WithEvents btnPlayerPause As System.Windows.Forms.Button
    Friend WithEvents MainMenu1 As System.Windows.Forms.MainMenu
    Friend WithEvents pnlBody As System.Windows.Forms.Panel
    Friend WithEvents lblPlayerStatus As System.Windows.Forms.Label
    Friend WithEvents udNormalize As System.Windows.Forms.NumericUpDown
    Friend WithEvents mnuItemDelAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuItemUnselAll As System.Windows.Forms.MenuItem
    Friend WithEvents lvwList As System.Windows.Forms.ListView
    Friend WithEvents mnuItemSelAll As System.Windows.Forms.MenuItem
    Friend WithEvents mnuItemDel As System.Windows.Forms.MenuItem
    Friend WithEvents mnuAbout As System.Windows.Forms.MenuItem
    Friend WithEvents chFileOpen As System.Windows.Forms.MenuItem
    Friend WithEvents btnPlayerStop As System.Windows.Forms.Button
    Friend WithEvents chFolderOpen As System.Windows.Forms.MenuItem
    Friend WithEvents lblPlayingFormat As System.Windows.Forms.Label
    Friend WithEvents mnuOpenFolder As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenEncodeList As System.Windows.Forms.MenuItem
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents mnuSaveEncodeList As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEncodeStart As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEncodeStop As System.Windows.Forms.MenuItem
    Friend WithEvents mnuExit As System.Windows.Forms.MenuItem
    Friend WithEvents mnuItem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPlayerPlay As System.Windows.Forms.MenuItem
    Friend WithEvents pbConvProg As System.Windows.Forms.ProgressBar
    Friend WithEvents mnuOptions As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVisSideWindowTab As System.Windows.Forms.MenuItem
    Friend WithEvents pnlPlayer As System.Windows.Forms.Panel
    Friend WithEvents chListMenu As System.Windows.Forms.ContextMenu
    Friend WithEvents chDeleteItem As System.Windows.Forms.MenuItem
    Friend WithEvents chDeleteAllItem As System.Windows.Forms.MenuItem
    Friend WithEvents chSelectAllItem As System.Windows.Forms.MenuItem
    Friend WithEvents btnPlayerPrev As System.Windows.Forms.Button
    Friend WithEvents lblTagArtist As System.Windows.Forms.Label
    Friend WithEvents lblPlayingTitle As System.Windows.Forms.Label
    Friend WithEvents csSeeker As AudioEncoder.CustomSeeker
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents pnlProgress As System.Windows.Forms.Panel
    Friend WithEvents lblTotal As System.Windows.Forms.Label
    Friend WithEvents MenuItem2 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPlay As System.Windows.Forms.MenuItem
    Friend WithEvents mnuItemSelBottom As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPlayerNext As System.Windows.Forms.MenuItem
    Friend WithEvents lblTagTitle As System.Windows.Forms.Label
    Friend WithEvents pbTotal As System.Windows.Forms.ProgressBar
    Friend WithEvents mnuPriority5 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem7 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuVis As System.Windows.Forms.MenuItem
    Friend WithEvents csVolume As VerticalCustomSeeker
    Friend WithEvents lblTagAlbum As System.Windows.Forms.Label
    Friend WithEvents mnuPlayerPause As System.Windows.Forms.MenuItem
    Friend WithEvents mnuBugReport As System.Windows.Forms.MenuItem
    Friend WithEvents mnuGetNewer As System.Windows.Forms.MenuItem
    Friend WithEvents mnuRename As System.Windows.Forms.MenuItem
    Friend WithEvents mnuItemSelUp As System.Windows.Forms.MenuItem
    Friend WithEvents mnuOpenCDTrack As System.Windows.Forms.MenuItem
    Friend WithEvents mnuMakeFileName As System.Windows.Forms.MenuItem
    Friend WithEvents chCDOpen As System.Windows.Forms.MenuItem
    Friend WithEvents chkStereoToMono As System.Windows.Forms.CheckBox
    Friend WithEvents mnuDelConvertedItem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuEncodeOneItem As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem6 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPlayer As System.Windows.Forms.MenuItem
    Friend WithEvents chSetFileNameFromTag As System.Windows.Forms.MenuItem
    Friend WithEvents chEncodeOneItem As System.Windows.Forms.MenuItem
    Friend WithEvents mnuFile As System.Windows.Forms.MenuItem
    Friend WithEvents txtTrackNum As System.Windows.Forms.TextBox
    Friend WithEvents MenuItem13 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPriority3 As System.Windows.Forms.MenuItem
    Friend WithEvents pnlInfo As System.Windows.Forms.Panel
    Friend WithEvents mnuResetStatus As System.Windows.Forms.MenuItem
    Friend WithEvents lblInfoValue As System.Windows.Forms.Label
    Friend WithEvents lblTagTrack As System.Windows.Forms.Label
    Friend WithEvents mnuVisInputTag As System.Windows.Forms.MenuItem
    Friend WithEvents chResetStatus As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem12 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPlayerPrevious As System.Windows.Forms.MenuItem
    Friend WithEvents lblTagYear As System.Windows.Forms.Label
    Friend WithEvents mnuVisLang As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem1 As System.Windows.Forms.MenuItem
    Friend WithEvents lblOutFileName As System.Windows.Forms.Label
    Friend WithEvents lblTagGenre As System.Windows.Forms.Label
    Friend WithEvents mnuEnglishHomepage As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem11 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuXreaHomepage As System.Windows.Forms.MenuItem
    Friend WithEvents lblTagComment As System.Windows.Forms.Label
    Friend WithEvents mnuPostFunction As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPriority4 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuSupportForum As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPlayerStop As System.Windows.Forms.MenuItem
    Friend WithEvents chPlayerPlay As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem3 As System.Windows.Forms.MenuItem
    Friend WithEvents lblOutFolder As System.Windows.Forms.Label
    Friend WithEvents mnuPriority2 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem8 As System.Windows.Forms.MenuItem
    Friend WithEvents mnuPriority1 As System.Windows.Forms.MenuItem
    Friend WithEvents MenuItem10 As System.Windows.Forms.MenuItem
    Friend WithEvents lblInfoTitle As System.Windows.Forms.Label
    Friend WithEvents lblConvStatus As System.Windows.Forms.Label


#Region "フィールド"

    ''' <summary>
    ''' Like every Integer field it starts at 0, which is also the first row's index, so the value 0
    ''' alone does not show that no row is in progress.
    ''' </summary>
    Private EncodingListIndex As Integer '現在変換中のリストボックスの位置

    ''' <summary>
    ''' Also starts at 0, the first row's index, until something assigns it.
    ''' </summary>
    Private m_AudioPlayerPlayingIndex As Integer '再生中なアイテムのリストインデックス

    Private m_PlayerPlayingTitle As String
    Private InfoDatas As InfoStatus
    ''' <summary>
    ''' A Mutex belongs to the thread that acquired it; ReleaseMutex from another thread throws, and
    ''' a holder that exits without releasing leaves it abandoned for the next waiter.
    ''' </summary>
    Private AppMutex As System.Threading.Mutex

    ''' <summary>
    ''' These values index ListViewItem.SubItems, where index 0 is the item's own Text, so FileTitle
    ''' is the row's main label and the 13 slots run from 0 to 12; a row needs all 13 subitems
    ''' before indexing up to InputFile, or SubItems throws ArgumentOutOfRangeException.
    ''' </summary>
    Public Const ListSubItem_FileTitle As Byte = 0
    Public Const ListSubItem_Status As Byte = 1
    Public Const ListSubItem_OutFormat As Byte = 2
    Public Const ListSubItem_OutputFolder As Byte = 3
    Public Const ListSubItem_Title As Byte = 4
    Public Const ListSubItem_Artist As Byte = 5
    Public Const ListSubItem_Album As Byte = 6
    Public Const ListSubItem_Genre As Byte = 7
    Public Const ListSubItem_Comment As Byte = 8
    Public Const ListSubItem_Year As Byte = 9
    Public Const ListSubItem_TrackNum As Byte = 10
    Public Const ListSubItem_Effect As Byte = 11
    Public Const ListSubItem_InputFile As Byte = 12

#End Region

#Region "変数"
    ''' <summary>
    ''' Holds Nothing until assigned; String methods called on it before then throw
    ''' NullReferenceException, while the &amp; operator treats it as an empty string.
    ''' </summary>
    Dim SupportFileExt As String
#End Region

End Class
