''' <summary>
''' Reads and writes the settings file (AudioEncoderSetting.ini): [section] lines and key=value
''' lines. A missing file, section or key gives the caller's default. Every Write saves the file.
''' </summary>
Public Class INIReader
    Private FilePath As String
    ''' <summary>
    ''' Section and key names are matched without regard to case, so "[data]" and "[DATA]" are the
    ''' same section.
    ''' </summary>
    Private Sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)

    Public Sub New(ByVal IniPath As String)
        FilePath = IniPath
        ' A missing file leaves no sections, and the first Write creates the file.
        If Not File.Exists(FilePath) Then Exit Sub
        Dim Current As Dictionary(Of String, String) = Nothing
        For Each Line As String In File.ReadAllLines(FilePath, Encoding.UTF8)
            Line = Line.Trim()
            If Line.StartsWith("[") And Line.EndsWith("]") Then
                Current = GetSection(Line.Substring(1, Line.Length - 2))
            ElseIf Current IsNot Nothing And Line.IndexOf("=") > 0 Then
                Current(Line.Substring(0, Line.IndexOf("="))) = Line.Substring(Line.IndexOf("=") + 1)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Creates the section on first use. Both parsing and Write go through this.
    ''' </summary>
    Private Function GetSection(ByVal Section As String) As Dictionary(Of String, String)
        If Not Sections.ContainsKey(Section) Then
            Sections(Section) = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
        End If
        Return Sections(Section)
    End Function

    Public Function ReadString(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As String) As String
        If Sections.ContainsKey(Section) AndAlso Sections(Section).ContainsKey(Key) Then Return Sections(Section)(Key)
        Return DefaultValue
    End Function

    Public Function ReadInteger(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Integer) As Integer
        Dim Value As Integer
        ' A missing or non-numeric value gives the default; for example "12x" fails TryParse.
        If Integer.TryParse(ReadString(Section, Key, ""), Value) Then Return Value
        Return DefaultValue
    End Function

    Public Function ReadBoolean(ByVal Section As String, ByVal Key As String, ByVal DefaultValue As Boolean) As Boolean
        Dim Value As Boolean
        ' Only "True" or "False", in any case, parse. Write stores CStr of a Boolean in that form,
        ' so saved values read back.
        If Boolean.TryParse(ReadString(Section, Key, ""), Value) Then Return Value
        Return DefaultValue
    End Function

    Public Sub Write(ByVal Section As String, ByVal Key As String, ByVal Value As Object)
        GetSection(Section)(Key) = CStr(Value)
        Dim Text As New StringBuilder
        ' The whole file is rebuilt from memory, so lines that parsing skipped are not written
        ' back.
        For Each Pair As KeyValuePair(Of String, Dictionary(Of String, String)) In Sections
            Text.AppendLine("[" & Pair.Key & "]")
            For Each Entry As KeyValuePair(Of String, String) In Pair.Value
                Text.AppendLine(Entry.Key & "=" & Entry.Value)
            Next
        Next
        File.WriteAllText(FilePath, Text.ToString(), Encoding.UTF8)
    End Sub
End Class
