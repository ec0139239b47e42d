' Stand-in for WMMEditor, the interop of the Windows Media Format SDK's metadata editor, which
' can't be had here. Only the members elveVan's TagInfoManager calls. It reads the attributes from
' the Content Description Object (Title, Author, Copyright, Description, Rating) and the Extended
' Content Description Object (WM/... names) in the header of an ASF (.wma) file, and Flush
' rewrites the header with those two objects renewed and the sizes set; the data is copied as is.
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
        Function GetAttributeByName(ByVal wStreamNum As Short, ByVal pszName As String, ByRef pType As WMT_ATTR_DATATYPE) As Byte()
    End Interface

    Public Class MetaEditor
        Public Shared Sub WMCreateEditor(ByRef ppEditor As IWMMetadataEditor)
            ppEditor = New AsfHeaderEditor()
        End Sub
        ' The value as text: strings without their NUL, numbers in decimal. Nothing when the
        ' file has no such attribute.
        Public Function GetStringAttributeByName(ByVal Editor As IWMHeaderInfo3, ByVal StreamNumber As Short, ByVal Name As String, ByVal Type As WMT_ATTR_DATATYPE) As String
            Dim t As WMT_ATTR_DATATYPE
            Dim v() As Byte = Editor.GetAttributeByName(StreamNumber, Name, t)
            If v Is Nothing Then Return Nothing
            Select Case t
                Case WMT_ATTR_DATATYPE.WMT_TYPE_STRING
                    Return System.Text.Encoding.Unicode.GetString(v).TrimEnd(Chr(0))
                Case WMT_ATTR_DATATYPE.WMT_TYPE_DWORD, WMT_ATTR_DATATYPE.WMT_TYPE_BOOL
                    Return BitConverter.ToUInt32(v, 0).ToString()
                Case WMT_ATTR_DATATYPE.WMT_TYPE_QWORD
                    Return BitConverter.ToUInt64(v, 0).ToString()
                Case WMT_ATTR_DATATYPE.WMT_TYPE_WORD
                    Return BitConverter.ToUInt16(v, 0).ToString()
            End Select
            Return Nothing
        End Function
    End Class

    Friend Class AsfHeaderEditor
        Implements IWMMetadataEditor, IWMHeaderInfo3

        Private Shared ReadOnly HeaderId As New Guid("75B22630-668E-11CF-A6D9-00AA0062CE6C")
        Private Shared ReadOnly FilePropertiesId As New Guid("8CABDCA1-A947-11CF-8EE4-00C00C205365")
        Private Shared ReadOnly ContentDescId As New Guid("75B22633-668E-11CF-A6D9-00AA0062CE6C")
        Private Shared ReadOnly ExtContentDescId As New Guid("D2D0A440-E307-11D2-97F0-00A0C95EA850")
        ' The five fields of the Content Description Object, in its order.
        Private Shared ReadOnly DescNames() As String = {"Title", "Author", "Copyright", "Description", "Rating"}

        Private Class Attr
            Public Name As String
            Public Type As WMT_ATTR_DATATYPE
            Public Value() As Byte
        End Class

        Private p_Path As String
        Private p_HeaderSize As Long
        Private p_Reserved() As Byte
        Private p_Objects As New List(Of Byte())
        Private p_Attrs As New List(Of Attr)

        ''' <summary>
        ''' Attributes are read only from the Content Description and Extended Content Description
        ''' objects. The Windows Media Format SDK's editor also reads attributes from the Metadata
        ''' and Metadata Library objects in the header extension, which this stub copies through as
        ''' plain bytes.
        ''' </summary>
        Public Sub Open(ByVal pwszFilename As String) Implements IWMMetadataEditor.Open
            Using br As New BinaryReader(File.OpenRead(pwszFilename))
                If New Guid(br.ReadBytes(16)) <> HeaderId Then Throw New InvalidDataException("Not an ASF file: " & pwszFilename)
                p_HeaderSize = br.ReadInt64()
                Dim count As Integer = br.ReadInt32()
                p_Reserved = br.ReadBytes(2)
                For i As Integer = 1 To count
                    Dim id As New Guid(br.ReadBytes(16))
                    Dim size As Long = br.ReadInt64()
                    If size < 24 OrElse br.BaseStream.Position - 24 + size > p_HeaderSize Then Throw New InvalidDataException("Broken ASF header")
                    Dim body() As Byte = br.ReadBytes(CInt(size - 24))
                    If id = ContentDescId Then
                        ReadContentDescription(body)
                    ElseIf id = ExtContentDescId Then
                        ReadExtContentDescription(body)
                    Else
                        Dim obj(CInt(size) - 1) As Byte
                        id.ToByteArray().CopyTo(obj, 0)
                        BitConverter.GetBytes(size).CopyTo(obj, 16)
                        body.CopyTo(obj, 24)
                        p_Objects.Add(obj)
                    End If
                Next
            End Using
            p_Path = pwszFilename
        End Sub

        Private Sub ReadContentDescription(ByVal body() As Byte)
            Dim pos As Integer = 10
            For i As Integer = 0 To 4
                Dim len As Integer = BitConverter.ToUInt16(body, i * 2)
                If len > 0 Then Store(DescNames(i), WMT_ATTR_DATATYPE.WMT_TYPE_STRING, Slice(body, pos, len))
                pos += len
            Next
        End Sub

        Private Sub ReadExtContentDescription(ByVal body() As Byte)
            Dim count As Integer = BitConverter.ToUInt16(body, 0)
            Dim pos As Integer = 2
            For i As Integer = 1 To count
                Dim nameLen As Integer = BitConverter.ToUInt16(body, pos)
                Dim name As String = System.Text.Encoding.Unicode.GetString(body, pos + 2, nameLen).TrimEnd(Chr(0))
                pos += 2 + nameLen
                Dim type As Integer = BitConverter.ToUInt16(body, pos)
                Dim valueLen As Integer = BitConverter.ToUInt16(body, pos + 2)
                ' In this object a BOOL is 4 bytes and the types are numbered apart from
                ' WMT_ATTR_DATATYPE's: 0 string, 1 bytes, 2 BOOL, 3 DWORD, 4 QWORD, 5 WORD.
                Store(name, FromAsfType(type), Slice(body, pos + 4, valueLen))
                pos += 4 + valueLen
            Next
        End Sub

        Private Shared Function FromAsfType(ByVal t As Integer) As WMT_ATTR_DATATYPE
            Select Case t
                Case 0 : Return WMT_ATTR_DATATYPE.WMT_TYPE_STRING
                Case 1 : Return WMT_ATTR_DATATYPE.WMT_TYPE_BINARY
                Case 2 : Return WMT_ATTR_DATATYPE.WMT_TYPE_BOOL
                Case 3 : Return WMT_ATTR_DATATYPE.WMT_TYPE_DWORD
                Case 4 : Return WMT_ATTR_DATATYPE.WMT_TYPE_QWORD
                Case 5 : Return WMT_ATTR_DATATYPE.WMT_TYPE_WORD
            End Select
            Return WMT_ATTR_DATATYPE.WMT_TYPE_BINARY
        End Function

        Private Shared Function ToAsfType(ByVal t As WMT_ATTR_DATATYPE) As Short
            Select Case t
                Case WMT_ATTR_DATATYPE.WMT_TYPE_STRING : Return 0
                Case WMT_ATTR_DATATYPE.WMT_TYPE_BOOL : Return 2
                Case WMT_ATTR_DATATYPE.WMT_TYPE_DWORD : Return 3
                Case WMT_ATTR_DATATYPE.WMT_TYPE_QWORD : Return 4
                Case WMT_ATTR_DATATYPE.WMT_TYPE_WORD : Return 5
            End Select
            Return 1
        End Function

        Private Shared Function Slice(ByVal b() As Byte, ByVal start As Integer, ByVal len As Integer) As Byte()
            Dim r(len - 1) As Byte
            Array.Copy(b, start, r, 0, len)
            Return r
        End Function

        ' Names match in any case, so one value stands for "Title" and a "title" beside it (as
        ' ffmpeg writes both); it stays in the Content Description Object when either name is
        ' one of its fields.
        Private Sub Store(ByVal name As String, ByVal type As WMT_ATTR_DATATYPE, ByVal value() As Byte)
            For Each a As Attr In p_Attrs
                If String.Equals(a.Name, name, StringComparison.OrdinalIgnoreCase) Then
                    If Array.IndexOf(DescNames, name) >= 0 Then a.Name = name
                    a.Type = type : a.Value = value
                    Return
                End If
            Next
            p_Attrs.Add(New Attr With {.Name = name, .Type = type, .Value = value})
        End Sub

        ''' <summary>
        ''' wStreamNum is ignored, so every attribute is looked up as a file-level one. The SDK's
        ''' editor keeps attributes per stream, with stream number 0 meaning the whole file.
        ''' </summary>
        Public Function GetAttributeByName(ByVal wStreamNum As Short, ByVal pszName As String, ByRef pType As WMT_ATTR_DATATYPE) As Byte() Implements IWMHeaderInfo3.GetAttributeByName
            For Each a As Attr In p_Attrs
                If String.Equals(a.Name, pszName, StringComparison.OrdinalIgnoreCase) Then
                    pType = a.Type
                    Return a.Value
                End If
            Next
            Return Nothing
        End Function

        ' Strings are kept with their terminating NUL, as the file holds them.
        Public Sub SetAttribute(ByVal wStreamNum As Short, ByVal pszName As String, ByVal Type As WMT_ATTR_DATATYPE, ByVal pValue() As Byte, ByVal cbLength As Short) Implements IWMHeaderInfo3.SetAttribute
            ' As in GetAttributeByName, wStreamNum is ignored, so a value set for a stream lands
            ' among the file-level attributes.
            If p_Path Is Nothing Then Throw New InvalidOperationException("No file is open")
            Dim len As Integer = CInt(cbLength) And &HFFFF
            Dim v() As Byte = Slice(pValue, 0, len)
            If Type = WMT_ATTR_DATATYPE.WMT_TYPE_STRING AndAlso (len < 2 OrElse v(len - 1) <> 0 OrElse v(len - 2) <> 0) Then
                ReDim Preserve v(len + 1)
            End If
            Store(pszName, Type, v)
        End Sub

        Public Sub Flush() Implements IWMMetadataEditor.Flush
            If p_Path Is Nothing Then Throw New InvalidOperationException("No file is open")
            Dim desc As New MemoryStream, ext As New MemoryStream
            Dim descBw As New BinaryWriter(desc), extBw As New BinaryWriter(ext)
            Dim descValues(4)() As Byte, extCount As Integer = 0
            For Each a As Attr In p_Attrs
                Dim i As Integer = Array.IndexOf(DescNames, a.Name)
                If i >= 0 Then
                    descValues(i) = a.Value
                Else
                    Dim name() As Byte = System.Text.Encoding.Unicode.GetBytes(a.Name & Chr(0))
                    extBw.Write(CUShort(name.Length)) : extBw.Write(name)
                    extBw.Write(ToAsfType(a.Type)) : extBw.Write(CUShort(a.Value.Length)) : extBw.Write(a.Value)
                    extCount += 1
                End If
            Next
            For i As Integer = 0 To 4
                descBw.Write(CUShort(If(descValues(i) Is Nothing, 0, descValues(i).Length)))
            Next
            For i As Integer = 0 To 4
                If descValues(i) IsNot Nothing Then descBw.Write(descValues(i))
            Next

            ' The two description objects go right after the File Properties Object.
            Dim objects As New List(Of Byte())(p_Objects)
            Dim at As Integer = objects.FindIndex(Function(o) New Guid(Slice(o, 0, 16)) = FilePropertiesId) + 1
            objects.Insert(at, MakeObject(ContentDescId, desc.ToArray()))
            Dim extBody As New MemoryStream
            extBody.Write(BitConverter.GetBytes(CUShort(extCount)), 0, 2)
            ext.WriteTo(extBody)
            objects.Insert(at + 1, MakeObject(ExtContentDescId, extBody.ToArray()))

            Dim newHeaderSize As Long = 30
            For Each o As Byte() In objects
                newHeaderSize += o.Length
            Next
            Dim tmp As String = p_Path & ".tmp"
            Using src As FileStream = File.OpenRead(p_Path)
                ' File Properties Object: the file size is the QWORD after the object's GUID,
                ' size and file ID.
                Dim fileSize As Long = src.Length - p_HeaderSize + newHeaderSize
                If at > 0 Then BitConverter.GetBytes(fileSize).CopyTo(objects(at - 1), 40)
                Using dst As FileStream = File.Create(tmp)
                    Dim bw As New BinaryWriter(dst)
                    bw.Write(HeaderId.ToByteArray()) : bw.Write(newHeaderSize) : bw.Write(objects.Count) : bw.Write(p_Reserved)
                    For Each o As Byte() In objects
                        bw.Write(o)
                    Next
                    bw.Flush()
                    src.Position = p_HeaderSize
                    src.CopyTo(dst)
                End Using
            End Using
            File.Delete(p_Path)
            File.Move(tmp, p_Path)
            p_HeaderSize = newHeaderSize
        End Sub

        Private Shared Function MakeObject(ByVal id As Guid, ByVal body() As Byte) As Byte()
            Dim obj(24 + body.Length - 1) As Byte
            id.ToByteArray().CopyTo(obj, 0)
            BitConverter.GetBytes(CLng(obj.Length)).CopyTo(obj, 16)
            body.CopyTo(obj, 24)
            Return obj
        End Function

        Public Sub Close() Implements IWMMetadataEditor.Close
            p_Path = Nothing
            p_Objects.Clear()
            p_Attrs.Clear()
        End Sub
    End Class
End Namespace
