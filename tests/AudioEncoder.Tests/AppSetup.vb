''' <summary>
''' Sets the program up as its start does, for tests that run inside the test host: the program
''' looks for lang\ beside Application.ExecutablePath (the test host here), so the shipped
''' English.xml is copied there; the settings go to a fresh ini of the test's own.
''' </summary>
Public Module AppSetup
    Private Ready As Boolean = False

    Public Sub Init()
        If Ready Then Exit Sub
        Dim LangDir As String = GetFolderName(Application.ExecutablePath) & "lang" & PathSepString
        Directory.CreateDirectory(LangDir)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "lang", "English.xml"), LangDir & "English.xml", True)
        IniManager = New INIReader(TestWav.TempPath(".ini"))
        IniManager.Write("DATA", "LangFile", "English.xml")
        IniManager.Write("DATA", "VERSION", GetVersionNumber())
        LangReaderInit(LangDir & "English.xml")
        Ready = True
    End Sub

    ''' <summary>Converts through AudioConverterCore as frmMain does; returns its result text.</summary>
    Public Function Convert(ByVal InPath As String, ByVal OutPathNoExt As String, ByVal Quality As String, Optional ByVal Effect As String = "") As String
        Init()
        Return New AudioConverterCore().AudioConvert(InPath, OutPathNoExt, Quality, Effect)
    End Function
End Module
