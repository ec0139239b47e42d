' Stand-in for WMMEditor, the interop of the Windows Media Format SDK's metadata editor, which
' can't be had here. Only the members elveVan's TagInfoManager calls; the ASF header reading
' and writing is to be filled in.
Namespace WMMEditor
    Public Enum WMT_ATTR_DATATYPE
        WMT_TYPE_DWORD = 0
        WMT_TYPE_STRING = 1
        WMT_TYPE_BINARY = 2
        WMT_TYPE_BOOL = 3
        WMT_TYPE_QWORD = 4
        WMT_TYPE_WORD = 5
        WMT_TYPE_GUID = 6
    End Enum

    Public Interface IWMMetadataEditor
        Sub Open(ByVal pwszFilename As String)
        Sub Close()
        Sub Flush()
    End Interface

    Public Interface IWMHeaderInfo3
        Sub SetAttribute(ByVal wStreamNum As Short, ByVal pszName As String, ByVal Type As WMT_ATTR_DATATYPE, ByVal pValue() As Byte, ByVal cbLength As Short)
    End Interface

    Public Class MetaEditor
        Public Shared Sub WMCreateEditor(ByRef ppEditor As IWMMetadataEditor)
            Throw New NotImplementedException()
        End Sub
        Public Function GetStringAttributeByName(ByVal Editor As IWMHeaderInfo3, ByVal StreamNumber As Short, ByVal Name As String, ByVal Type As WMT_ATTR_DATATYPE) As String
            Throw New NotImplementedException()
        End Function
    End Class
End Namespace
