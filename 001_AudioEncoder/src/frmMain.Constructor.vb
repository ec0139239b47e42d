Imports kzDecoderCore
Imports elveVan

Partial Public Class frmMain
    Inherits System.Windows.Forms.Form

#Region " Windows 窗体设计器生成的代码 "

    Public Sub New()
        MyBase.New()
        InitializeComponent()
        w_splash = New Splash
        Dim LangFile As String = GetFolderName(Application.ExecutablePath) & "lang" & PathSepString
        ' First run: no language chosen yet, or its file is gone.
        If Not File.Exists(LangFile & IniManager.ReadString("DATA", "LangFile", "")) Then
            Dim Dlg As New SelectLang
            Dlg.ShowDialog()
        End If
        ' The key is read again rather than reused, so a value written while SelectLang was open
        ' is the one loaded.
        LangReaderInit(LangFile & IniManager.ReadString("DATA", "LangFile", ""))
        AddHandler Load, AddressOf frmMain_Load
        AddHandler Closing, AddressOf frmMain_Closing
        AddHandler Closed, AddressOf frmMain_Closed
        AddHandler Resize, AddressOf frmMain_Resize
        AddHandler KeyDown, AddressOf frmMain_KeyDown
        ' A space-separated list of supported file extensions.
        SupportFileExt = "wav mp3 mp2 mp1 rmp ape mid midi cda ogg avi vqf wma asf wmv wm flac"
        InfoDatas = New InfoStatus(8)
        ' These calls and InitFlatTab read language text, so they must come after LangReaderInit.
        SetLangText(Me)
        SetLangTextMenu(Me.Name, MainMenu1)
        SetLangTextMenu(Me.Name, chOpenMenu)
        SetLangTextMenu(Me.Name, chListMenu)
        InitFlatTab()
        ' Adds each .xml file in the lang folder as a menu entry.
        FindLangFile()
        cbGenre.Items.AddRange(GenreList.GetGenreArray())
        ' EncodeEnded resets the title to this same text after encoding.
        Text = "AudioEncoder " & GetVersionNumber()
    End Sub

#End Region


End Class
