<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Sets the program up as its start does, for tests that run inside the test host: the program
''' looks for lang\ beside Application.ExecutablePath (the test host here), so the shipped
''' English.xml is copied there; the settings go to a fresh ini of the test's own.
''' </summary>
Public Module AppSetup
    Private Ready As Boolean = False

    Private Form As frmMain
    Private T As Timer

    Public Sub Init()
        If Ready Then
            ' Disposing a frmMain clears the language texts.
            LangReaderInit(GetFolderName(Application.ExecutablePath) & "lang" & PathSepString & "English.xml")
            Exit Sub
        End If
        Dim LangDir As String = GetFolderName(Application.ExecutablePath) & "lang" & PathSepString
        Directory.CreateDirectory(LangDir)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "lang", "English.xml"), LangDir & "English.xml", True)
        IniManager = New INIReader(TestWav.TempPath(".ini"))
        IniManager.Write("DATA", "LangFile", "English.xml")
        IniManager.Write("DATA", "VERSION", GetVersionNumber())
        IniManager.Write("DATA", "Action", 0)
        IniManager.Write("MainWindow", "Width", 700)
        IniManager.Write("MainWindow", "ListColums0", 150)
        LangReaderInit(LangDir & "English.xml")
        Ready = True
    End Sub

    ''' <summary>
    ''' The one main window of the test run: frmMain takes a named mutex, and a second one in the
    ''' same process started with arguments ends the process; closing it ends the process too.
    ''' </summary>
    Public Function MainForm() As frmMain
        Init()
        If Form Is Nothing Then
            Form = New frmMain()
            ' Showing it from the test host's threads fails inside Mono's X11 driver (attaching the
            ' main menu), so its Load handler runs as the Load event would run it.
            CallPrivate(Form, "frmMain_Load", Form, EventArgs.Empty)
        End If
        Form.lvwList.Items.Clear()
        Return Form
    End Function

    ''' <summary>
    ''' Closes, from the message loop, every window that opens over the main window (a message box
    ''' or dialog the called code shows) until the first one, and lists their titles.
    ''' </summary>
    Public Function DismissDialogs() As List(Of String)
        Dim Seen As New List(Of String)
        If T IsNot Nothing Then T.Dispose()
        T = New Timer With {.Interval = 200}
        AddHandler T.Tick, Sub()
                               For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                   If Not TypeOf f Is frmMain Then
                                       Seen.Add(f.Text)
                                       f.Close()
                                       T.Stop()
                                   End If
                               Next
                           End Sub
        T.Start()
        Return Seen
    End Function

    ''' <summary>Calls one of frmMain's private members, as its menus and events do.</summary>
    Public Function CallPrivate(ByVal Target As Object, ByVal Name As String, ByVal ParamArray Args() As Object) As Object
        Return Target.GetType().GetMethod(Name, Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(Target, Args)
    End Function

    ''' <summary>Converts through AudioConverterCore as frmMain does; returns its result text.</summary>
    Public Function Convert(ByVal InPath As String, ByVal OutPathNoExt As String, ByVal Quality As String, Optional ByVal Effect As String = "") As String
        Init()
        Return New AudioConverterCore().AudioConvert(InPath, OutPathNoExt, Quality, Effect)
    End Function
End Module
