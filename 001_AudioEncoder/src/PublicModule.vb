' Shared helpers for the encoder's Windows Forms front end: encoder display names, a version
' label, a language-text table read from XML and applied to forms, toolbars and menus, and path,
' drawing and file utilities. LangReaderInit must run before any SetLangText call, because it
' fills two parallel arrays that LangReaderRead searches by key. After LangReaderClear, lookups
' throw inside LangReaderRead and return "", so the screens keep their designer text. The setting
' reader is built at module load from the executable's folder.
Imports System.IO
Imports System.Threading
Imports System.Xml

Public Module PublicModule
#Region "Public Const"
  Public Const cstMpegAudioLayer3NameLAME As String = "Mp3 (LAME)"
  Public Const cstMpegAudioLayer3NameGOGO As String = "Mp3 (GOGO)"
  Public Const cstMonkeysAudioName As String = "Monkey'sAudio"
  Public Const cstOggVorbisName As String = "OggVorbis"
  Public Const cstTwinVQName As String = "TwinVQ"
  Public Const cstWindowsMediaAudioName As String = "WindowsMediaAudio V9"
  Public Const cstPCMWaveName As String = "Wave"
  Public Const cstFLACName As String = "FLAC"
#End Region

#Region "Public Obj"
#End Region

#Region "Public Variable"
  Private LangTextAry As String()
  Private LangTextKeys As String()
#End Region

#Region "Public String"
  ''' <summary>
  ''' The platform's folder separator. It must stay above IniManager, because module fields
  ''' initialise in order and GetFolderName reads it.
  ''' </summary>
  Public PathSepString As String = Path.DirectorySeparatorChar
  Public IniManager As New INIReader(GetFolderName(Application.ExecutablePath) + "AudioEncoderSetting.ini")
#End Region

#Region "Version String"
  Public Function GetVersionNumber() As String
    Dim Ver As String() = New String() _
    {"", "a", "b", "c", "d", "e", "f", "g", "h", "i"}
    Dim VerStep As String = Ver(Application.ProductVersion.Split(".").GetValue(2))
    Dim VerSync As Integer = Application.ProductVersion.Split(".").GetValue(1)
    Return Application.ProductVersion.Split(".").GetValue(0) & "." & VerSync.ToString("00") & VerStep
  End Function
#End Region

#Region "LangReader"
  Public Sub LangReaderInit(ByVal FileName As String)
    Dim ds As New DataSet
    Dim Count As Integer = 0
    Dim xStream As New FileStream(FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
    Dim xRead As New XmlTextReader(xStream)
    'external entities are not resolved
    xRead.XmlResolver = Nothing
    Try
      ds.ReadXml(xRead)
    Finally
      xRead.Close()
      xStream.Close()
    End Try
    ' This goes back to the same DataSet and takes the rows of its "section" table. Each row adds
    ' one key from "name" and its text from "value", stored at the same index.
    Dim tbl As DataRowCollection = ds.Tables("lang").DataSet.Tables("section").Rows
    ' With zero rows both arrays become empty, not Nothing, so later lookups simply miss.
    ReDim LangTextAry(tbl.Count - 1)
    ReDim LangTextKeys(tbl.Count - 1)
    Dim MyRow As DataRow
    For Each MyRow In tbl
      LangTextAry(Count) = MyRow("value")
      LangTextKeys(Count) = MyRow("name")
      Count += 1
    Next
    tbl.Clear()
    tbl = Nothing
    MyRow = Nothing
    Count = 0
    ds.Clear()
    ds = Nothing
  End Sub

  Public Function LangReaderRead(ByVal ObjName As String) As String
    Try
      'get target control(form) index
      Dim s As Integer = Array.IndexOf(LangTextKeys, ObjName)
      'if find target
      If s >= 0 Then
        Return LangTextAry(s)
      Else
        Return ""
      End If
    Catch
      Return ""
    End Try
  End Function

  Public Sub LangReaderClear()
    LangTextKeys = Nothing
    LangTextAry = Nothing
  End Sub

  Public Sub SetLangText(ByRef frmTarget As Control)
    SetLangTextControl(frmTarget.Name, frmTarget)
  End Sub

  Public Sub SetLangTextControl(ByRef FormName As String, ByRef Ctrl As Control)
    For Count As Integer = 0 To Ctrl.Controls.Count - 1
      Dim ctlTarget As Control = Ctrl.Controls(Count)
      Dim CtrlTypeString As String = ctlTarget.GetType.Name
      ' ToolBar and AudioFormatSetting get no text replacement and no recursion. Toolbars are
      ' handled by button index below, and AudioFormatSetting is left as it is.
      Select Case CtrlTypeString
        Case "ToolBar", "AudioFormatSetting"

        Case Else
          'read data from file(mem)
          Dim strTmpReadStr As String = LangReaderRead(FormName & "." & ctlTarget.Name)
          'if read .....
          If strTmpReadStr <> "" Then
            'replace text with language text file
            ctlTarget.Text = strTmpReadStr
          End If
          'sub-control text replace
          If ctlTarget.Controls.Count > 0 Then
            SetLangTextControl(FormName, ctlTarget)
          End If
      End Select
      Select Case CtrlTypeString
        Case "ToolBar"
          ' Unlike other controls, button text is always overwritten. The key uses the 1-based
          ' position, for example "frmMain.ToolBar1:1", and a missing key leaves the button blank.
          SetLangTextToolBar(FormName, ctlTarget)
      End Select
    Next
  End Sub

  Public Sub SetLangTextToolBar(ByRef FormName As String, ByRef Tbar As ToolBar)
    For Count As Integer = 0 To Tbar.Buttons.Count - 1
      Dim ToolButton As ToolBarButton = Tbar.Buttons(Count)
      ToolButton.Text = LangReaderRead(FormName & "." & Tbar.Name & ":" & CStr(Count + 1))
    Next
  End Sub

  Public Sub SetLangTextMenu(ByRef FormName As String, ByRef Mnu As Menu)
    For Cnt As Integer = 0 To Mnu.MenuItems.Count - 1
      Dim ctlTarget As MenuItem = Mnu.MenuItems(Cnt)
      ' Items whose text is "-" are separators and keep that text.
      If ctlTarget.Text = "-" Then Continue For
      If ctlTarget.MenuItems.Count > 0 Then
        SetLangTextMenu(FormName, ctlTarget)
      End If
      ' The key is built from the item's current caption, for example "frmMain.&File". A second
      ' pass would look up the translated caption instead.
      ctlTarget.Text = LangReaderRead(FormName & "." & ctlTarget.Text)
    Next
  End Sub
#End Region

#Region "File Open Helper"
  Public Function GetFolderName(ByVal strFullPath As String) As String
    Dim FileInfo As FileInfo
    Try
      FileInfo = New FileInfo(strFullPath)
    Catch
      Return ""
    End Try
    ' Adds a trailing separator only when it is missing. "C:\app\x.exe" gives "C:\app\", while a
    ' root-level file's DirectoryName already ends in one.
    If FileInfo.DirectoryName.Substring(FileInfo.DirectoryName.Length - 1, 1) = PathSepString Then
      Return FileInfo.DirectoryName
    Else
      Return FileInfo.DirectoryName + PathSepString
    End If
  End Function

  Public Function GetFileTitle(ByVal strFullPath As String, Optional ByVal NotReturnExe As Boolean = False) As String
    Dim FileInfo As FileInfo
    Try
      FileInfo = New FileInfo(strFullPath)
    Catch
      Return ""
    End Try
    If Not NotReturnExe Then
      Return FileInfo.Name
    Else
      ' With NotReturnExe set, "song.wav" gives "song". A name with no extension is returned
      ' whole.
      Return FileInfo.Name.Substring(0, FileInfo.Name.Length - FileInfo.Extension.Length)
    End If
  End Function

  Public Function GetRoundRectPath(ByVal x As Integer, _
                ByVal y As Integer, _
                ByVal width As Integer, _
                ByVal height As Integer, _
                ByVal ellisize As Integer) As System.Drawing.Drawing2D.GraphicsPath
    ' Corner arcs are added clockwise from top-left. ellisize is the diameter of each corner
    ' circle, so it should not exceed width or height.
    Dim path As New System.Drawing.Drawing2D.GraphicsPath
    With path
      .AddArc(New Rectangle(x, y, ellisize, ellisize), 180, 90)
      .AddArc(New Rectangle(x + width - ellisize, y, ellisize, ellisize), 270, 90)
      .AddArc(New Rectangle(x + width - ellisize, y + _
                 height - ellisize, ellisize, ellisize), 0, 90)
      .AddArc(New Rectangle(x, y + height - ellisize, _
                 ellisize, ellisize), 90, 90)
      .CloseFigure()
    End With
    Return path
  End Function

  Public Sub Wait(ByVal mili As Integer)
    Thread.Sleep(mili)
    ' Blocks the calling thread for the delay, then pumps pending window messages so the UI can
    ' repaint.
    Application.DoEvents()
  End Sub

  Public Sub FileDelete(ByVal Path As String)
    If Not File.Exists(Path) Then Exit Sub
    Try
      ' set the file attributes to normal
      File.SetAttributes(Path, FileAttributes.Normal)
      File.Delete(Path)
    Catch ex As Exception
      Console.WriteLine("IOEXP:" & ex.Message)
    End Try
  End Sub

  Public Sub WaitToWhenFileIsFree(ByVal Path As String)
    Dim fi As FileInfo
    Dim WaitCount As Integer
    Dim FileErr As Integer
    Dim sm As System.IO.Stream
    Try
      fi = New FileInfo(Path)
      If Not fi.Exists Then Return
    Catch
      Return
    End Try
Retry:
    FileErr = 0
    Try
      ' Share mode 0 (FileShare.None) makes the open fail while any other handle is open on the
      ' file.
      sm = fi.Open(FileMode.Open, FileAccess.ReadWrite, 0)
      sm.Close()
    Catch
      FileErr = -1
    End Try
    Try
      ' When the open failed, sm holds the previous stream or Nothing, so any error here is
      ' ignored.
      sm.Close()
    Catch
    End Try
    If FileErr = -1 Then
      WaitCount += 1
      ' Gives up silently after 100 failed attempts, about 10 seconds at 100 ms each.
      If WaitCount = 100 Then Return
      Wait(100)
      GoTo Retry
    End If
  End Sub
#End Region

End Module
