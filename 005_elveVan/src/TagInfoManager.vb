' Reads and writes title, artist, album, comment, year, track number and genre for audio files,
' picking a format from the file extension given to the constructor. ReadTagInfo and WriteTagInfo
' dispatch on that choice to the per-format methods. TwinVQ files and WAV RIFF LIST chunks are
' parsed and rewritten directly with BinaryReader and BinaryWriter. Ogg Vorbis, APE and FLAC go
' through native kz-prefixed calls, WMA through the Windows Media metadata editor interfaces, and
' MP3-family files through the id3 class. The only shared state is the path and the format chosen
' at construction, so every read or write reopens the file, and MIDI files can only be read.
Imports System.IO
Imports WMMEditor

Public Class TagInfoManager

    ''' <summary>
    ''' Path given to the constructor; each reader and writer opens it again, and the TwinVQ and
    ''' Vorbis writers derive their temporary file names from it.
    ''' </summary>
    Private FileName As String
    ''' <summary>
    ''' Set once by the constructor. An extension that is not listed leaves the enum's zero value,
    ''' Unknown, so ReadTagInfo returns seven empty strings and WriteTagInfo changes nothing.
    ''' </summary>
    Private TagType As TagFormatType
    Private Enum TagFormatType
        Unknown
        NoInfo
        IDTag
        OggTag
        TwinVQ
        WMA
        ListChunk
        ApeTag
        Midi
        FLAC
    End Enum
    Public Sub New(ByVal strFileName As String)
        FileName = strFileName
        ' Takes the text after the last dot, lowercased. For "Song.MP3" this is "mp3", so the type
        ' is IDTag. With no dot, InStrRev gives 0 and the whole name is compared instead.
        Select Case Microsoft.VisualBasic.LCase(Microsoft.VisualBasic.Mid(FileName, InStrRev(FileName, ".") + 1))
            Case "wav"
                TagType = TagFormatType.ListChunk
            Case "mp3", "mp2", "mp1", "rmp"
                TagType = TagFormatType.IDTag
            Case "ogg"
                TagType = TagFormatType.OggTag
            Case "vqf"
                TagType = TagFormatType.TwinVQ
            Case "wma"
                TagType = TagFormatType.WMA
            Case "ape"
                TagType = TagFormatType.ApeTag
            Case "mid", "midi"
                TagType = TagFormatType.Midi
            Case "flac"
                TagType = TagFormatType.FLAC
        End Select
    End Sub
    Public Function ReadTagInfo() As TagInfo
        Dim Tag As TagInfo
        ' A type with no case here, such as Unknown, leaves Tag as the structure's default value,
        ' with every field Nothing.
        Select Case TagType
            Case TagFormatType.IDTag
                Tag = ReadID3Tag()
            Case TagFormatType.OggTag
                Tag = ReadVorbisTag()
            Case TagFormatType.TwinVQ
                Tag = ReadTwinVQTag()
            Case TagFormatType.WMA
                Tag = ReadWMMetaData()
            Case TagFormatType.ListChunk
                Tag = ReadListChunk()
            Case TagFormatType.ApeTag
                Tag = ReadApeTag()
            Case TagFormatType.Midi
                Tag = ReadMidiTag()
            Case TagFormatType.FLAC
                Tag = ReadFLACTag()
            Case TagFormatType.NoInfo
                Tag = New TagInfo()
        End Select
        ' Readers may return fields that are Nothing or padded with NUL characters; NTrim turns
        ' each of them into a trimmed string, never Nothing.
        With Tag
            .Album = NTrim(.Album)
            .Artist = NTrim(.Artist)
            .Comment = NTrim(.Comment)
            .Genre = NTrim(.Genre)
            .Title = NTrim(.Title)
            .TrackNo = NTrim(.TrackNo)
            .Year = NTrim(.Year)
        End With
        GC.Collect()
        Return Tag
    End Function
    Public Sub WriteTagInfo(ByVal Tag As TagInfo)
        ' Midi, NoInfo and Unknown have no case, so for those types nothing is written and no
        ' error is raised.
        Select Case TagType
            Case TagFormatType.IDTag
                WriteID3Tag(Tag)
            Case TagFormatType.TwinVQ
                WriteTwinVQTag(Tag)
            Case TagFormatType.ListChunk
                WriteListChunk(Tag)
            Case TagFormatType.WMA
                WriteWMMetaData(Tag)
            Case TagFormatType.OggTag
                WriteVorbisTag(Tag)
            Case TagFormatType.FLAC
                WriteFLACTag(Tag)
            Case TagFormatType.ApeTag
                WriteApeTag(Tag)
        End Select
        GC.Collect()
    End Sub

    '<-- TwinVQ Tag --> 
    Public Function ReadTwinVQTag() As TagInfo
        Dim Tag As TagInfo
        Dim Data() As Byte
        ' Any failure, including reading past the end of a short file, jumps to EndRead and
        ' returns whatever fields were filled so far.
        On Error GoTo EndRead
        Dim MetaFile As New FileInfo(FileName)
        Dim BR As New BinaryReader(MetaFile.OpenRead)
        ' The 12-byte magic must match exactly; otherwise the default structure is returned, with
        ' every field Nothing.
        If New String(BR.ReadChars(12)) <> "TWIN97012000" Then
            BR.Close()
            Return Tag
        End If
        ' This header size is stored big-endian, so the bytes are reversed before conversion. It
        ' bounds the chunk scan: the scan stops once the position passes this value plus 12.
        Dim DataChunkStartPos As Int32 = BytesToInt32(BR.ReadBytes(4), True)
        Dim ChunkType As String
        Dim ChunkSize As Int32
        Dim I16 As Int16
        Dim ChunkText As String

        Do
            ChunkType = New String(BR.ReadChars(4))
            Select Case ChunkType
                Case "DATA"
                    ' Reaching the audio chunk ends the scan, because tag chunks are expected only
                    ' before it.
                    BR.BaseStream.Position = DataChunkStartPos + 12
                    Exit Do
                Case "NAME", "COMT", "AUTH", "ALBM" ' String
                    ChunkSize = BoundedChunkSize(BR.BaseStream, BytesToInt32(BR.ReadBytes(4), True))
                    Data = BR.ReadBytes(ChunkSize)
                    ChunkText = System.Text.Encoding.Default.GetString(Data)
                    Select Case ChunkType
                        Case "NAME"
                            Tag.Title = ChunkText
                        Case "COMT"
                            Tag.Comment = ChunkText
                        Case "AUTH"
                            Tag.Artist = ChunkText
                        Case "ALBM"
                            Tag.Album = ChunkText
                    End Select
                ' These chunks have a 4-byte size that is skipped, then a big-endian Int16. YEAR
                ' carries one more byte, which is consumed on the YEAR branch below so that the
                ' next chunk ID lines up.
                Case "YEAR", "TRAC" ' INT16 4Byte
                    Data = BR.ReadBytes(4)
                    I16 = BytesToInt16(BR.ReadBytes(2), True)
                    Select Case ChunkType
                        Case "YEAR"
                            Tag.Year = CStr(I16)
                            I16 = BR.ReadByte
                        Case "TRAC"
                            Tag.TrackNo = CStr(I16)
                    End Select
                ' COMM is skipped as a fixed 20 bytes, which include its own size field.
                Case "COMM"
                    Data = BR.ReadBytes(20)
                ' Unknown chunks are skipped by their big-endian size, clamped to the bytes left
                ' in the file.
                Case Else
                    ChunkSize = BoundedChunkSize(BR.BaseStream, BytesToInt32(BR.ReadBytes(4), True))
                    Data = BR.ReadBytes(ChunkSize)
            End Select
            If BR.BaseStream.Position > DataChunkStartPos + 12 Then
                Exit Do
            End If
        Loop
EndRead:
        BR.Close()
        Return Tag
    End Function
    Public Sub WriteTwinVQTag(ByVal Tag As TagInfo)
        Dim MetaFile As New FileInfo(FileName)
        Dim BR As New BinaryReader(MetaFile.OpenRead)

        ' The new file is built beside the original and moved over it only at the end, so the
        ' reader keeps the untouched source open throughout.
        Dim TmpFile As New FileInfo(FileName + ".temporary")
        Dim BW As New BinaryWriter(TmpFile.OpenWrite)
        BW.Write(BR.ReadBytes(12))
        ' Writes a 4-byte Integer zero as a placeholder for the header size, which is patched
        ' further down once the chunk lengths are known.
        BW.Write(0)
        ' CopyCommChunk returns the reader to offset 12, so the old size field is still the next
        ' thing the reader sees.
        CopyCommChunk(BR, BW)
        If Tag.Title <> "" Then
            BW.Write(StrToBytes("NAME"))
            ' This writes the length big-endian. For a length of 5, Int32ToBytes gives {5,0,0,0};
            ' reversing gives {0,0,0,5}; ToInt32 reads that as &H05000000 on a little-endian host;
            ' BinaryWriter then stores 00 00 00 05.
            BW.Write(BytesToInt32(Int32ToBytes(StrToBytes(Tag.Title).Length), True))
            BW.Write(StrToBytes(Tag.Title))
        End If
        If Tag.Artist <> "" Then
            BW.Write(StrToBytes("AUTH"))
            BW.Write(BytesToInt32(Int32ToBytes(StrToBytes(Tag.Artist).Length), True))
            BW.Write(StrToBytes(Tag.Artist))
        End If
        If Tag.Comment <> "" Then
            BW.Write(StrToBytes("COMT"))
            BW.Write(BytesToInt32(Int32ToBytes(StrToBytes(Tag.Comment).Length), True))
            BW.Write(StrToBytes(Tag.Comment))
        End If
        If Tag.Album <> "" Then
            BW.Write(StrToBytes("ALBM"))
            BW.Write(BytesToInt32(Int32ToBytes(StrToBytes(Tag.Album).Length), True))
            BW.Write(StrToBytes(Tag.Album))
        End If
        ' A year is written only when it is numeric and between 1 and 32767, because it is stored
        ' as an Int16. Anything else is dropped without notice.
        If Tag.Year <> "" And IsNumeric(Tag.Year) Then
            If CType(Tag.Year, Double) > 0 And CType(Tag.Year, Double) <= 32767 Then
                BW.Write(StrToBytes("YEAR"))
                BW.Write(BytesToInt32(Int32ToBytes(3), True))
                ' Int16ToBytes puts the high byte first, so 2003 (&H07D3) becomes {&H07,&HD3}.
                ' ToInt16 reads that as &HD307 and the writer stores 07 D3, which is big-endian.
                ' The extra zero byte makes the 3-byte size.
                BW.Write(BytesToInt16(Int16ToBytes(CType(Tag.Year, Short))))
                BW.Write(CType(0, Byte))
            End If
        End If
        If Tag.TrackNo <> "" And IsNumeric(Tag.TrackNo) Then
            If CType(Tag.TrackNo, Double) > 0 And CType(Tag.TrackNo, Double) <= 32767 Then
                BW.Write(StrToBytes("TRAC"))
                BW.Write(BytesToInt32(Int32ToBytes(2), True))
                BW.Write(BytesToInt16(Int16ToBytes(CType(Tag.TrackNo, Short))))
            End If
        End If
        Dim MemPos = BW.BaseStream.Position
        ' The header size counts everything written after the 16 bytes of magic and size field. It
        ' is byte-swapped in the same way as the chunk lengths, then written over the placeholder
        ' at offset 12.
        Dim ChunkSize As Integer = BytesToInt32(Int32ToBytes(BW.BaseStream.Position - 16), True)
        BW.BaseStream.Position = 12 ' Size
        BW.Write(ChunkSize)
        BW.BaseStream.Position = MemPos
        ' The reader is still at offset 12, so this reads the old file's header size, which bounds
        ' the skip loop below.
        ChunkSize = BytesToInt32(BR.ReadBytes(4), True)
        Dim ChunkType As String
        Dim Data() As Byte
        ' The old tag chunks are read and thrown away. The new ones have already been written, so
        ' only the part after them is copied.
        Do
            ChunkType = New String(BR.ReadChars(4))
            If ChunkType <> "DATA" Then
                Dim LocalChunkSize As Integer = BoundedChunkSize(BR.BaseStream, BytesToInt32(BR.ReadBytes(4), True))
                Data = BR.ReadBytes(LocalChunkSize)
            Else
                Exit Do
            End If
            If BR.BaseStream.Position > ChunkSize + 12 Then
                Exit Do
            End If
        Loop
        ' Everything from the point where the scan stopped is copied one byte at a time; ReadByte
        ' raising at the end of the stream ends the loop.
        Do
            Try
                BW.Write(BR.ReadByte)
            Catch
                Exit Do
            End Try
        Loop
        BW.Close()
        BR.Close()
        ' Both streams must be closed before the original can be deleted and the temporary file
        ' renamed over it.
        MetaFile.Delete()
        TmpFile.MoveTo(FileName)
    End Sub
    ''' <summary>
    ''' Copies the first COMM chunk, with its ID, size and body, to the writer. It scans from offset
    ''' 16, just after the magic and header size, and stops at DATA or after the copy.
    ''' </summary>
    Private Sub CopyCommChunk(ByVal BR As BinaryReader, ByVal BW As BinaryWriter)
        Dim MemPos As Integer = BR.BaseStream.Position
        BR.BaseStream.Position = 16
        Dim ChunkType As String
        Dim Size() As Byte
        Dim Data() As Byte
        Do
            ChunkType = New String(BR.ReadChars(4))
            If ChunkType = "COMM" Then
                Size = BR.ReadBytes(4)
                BW.Write(StrToBytes("COMM"))
                ' BytesToInt32 without reversing writes the 4 size bytes back in their original
                ' order. It must run before the next line, because that call reverses the Size
                ' array in place.
                BW.Write(BytesToInt32(Size))
                BW.Write(BR.ReadBytes(BoundedChunkSize(BR.BaseStream, BytesToInt32(Size, True))))
                Exit Do
            ElseIf ChunkType = "DATA" Then
                Exit Do
            Else
                Data = BR.ReadBytes(BoundedChunkSize(BR.BaseStream, BytesToInt32(BR.ReadBytes(4), True)))
            End If
        Loop
        ' Restores the caller's read position so that WriteTwinVQTag can go on from where it left
        ' off.
        BR.BaseStream.Position = MemPos
    End Sub
    '<-- OggTag -->
    Public Sub WriteVorbisTag(ByVal Tag As TagInfo)
        Dim vc As IntPtr
        ' The name and value arrays are parallel: index a of vcd holds the value stored under the
        ' field name at index a of vcn.
        Dim vcn As String() = {"ALBUM", "ARTIST", "COMMENT", "DATE", "TITLE", "TRACKNUMBER", "GENRE"}
        Dim vcd As String() = {Tag.Album, Tag.Artist, Tag.Comment, Tag.Year, Tag.Title, Tag.TrackNo, Tag.Genre}
        Dim TmpName As String = FileName + ".tagwrite.temp"
        ' A True result from the init call is treated as failure, and the file is left untouched.
        If kzOgg_Vorbis_CommentInit(vc, FileName) Then Exit Sub
        kzOgg_Vorbis_CommentClear(vc)
        For a = 0 To vcn.GetUpperBound(0)
            If vcd(a) <> "" Then
                ' Each entry is NAME=value in UTF-8 with a trailing NUL. Any "=" in a value
                ' becomes "-", so Title "A=B" is stored as "TITLE=A-B". Empty fields are left out.
                vcd(a) = vcd(a).Replace("=", "-")
                kzOgg_Vorbis_CommentAdd(vc, System.Text.Encoding.UTF8.GetBytes(vcn(a) & "=" & vcd(a) & vbNullChar))
            End If
        Next
        ' The result is saved to a temporary file, and the original is replaced only
        ' afterwards. Without a temporary file the save failed, and the original is kept.
        kzOgg_Vorbis_CommentSave(vc, TmpName)
        kzOgg_Vorbis_CommentClose(vc)
        ' If the temporary file is missing after the save, the original is kept, and the exception
        ' carries the temporary path.
        If Not File.Exists(TmpName) Then Throw New IOException(TmpName)
        File.Delete(FileName)
        File.Move(TmpName, FileName)
    End Sub
    Public Function ReadVorbisTag() As TagInfo
        Dim vc As IntPtr
        Dim vcn As String() = {"ALBUM", "ARTIST", "COMMENT", "DATE", "TITLE", "TRACKNUMBER", "GENRE"}
        Dim ValuePtr As IntPtr
        Dim ValueSize As Integer
        ' On init failure the default structure is returned, with fields Nothing; ReadTagInfo
        ' later turns these into empty strings.
        If kzOgg_Vorbis_CommentInit(vc, FileName) Then Return Nothing
        For a = 0 To vcn.GetUpperBound(0)
            ' The vcn array is reused: each field name is replaced in place by its value, or by ""
            ' when the read fails or returns no bytes.
            If kzOgg_Vorbis_CommentRead(vc, vcn(a), vcn(a).Length, ValuePtr, ValueSize) = 0 Then
                If ValueSize > 0 Then
                    Dim ValueBytes(ValueSize - 1) As Byte
                    System.Runtime.InteropServices.Marshal.Copy(ValuePtr, ValueBytes, 0, ValueSize)
                    vcn(a) = System.Text.Encoding.UTF8.GetString(ValueBytes)
                    ' The native buffer holds the whole NAME=value entry, so the text after the
                    ' "=" is kept. For example, "ARTIST=Foo" gives "Foo".
                    vcn(a) = vcn(a).Split(CChar("="))(1)
                Else
                    vcn(a) = ""
                End If
            Else
                vcn(a) = ""
            End If
        Next
        kzOgg_Vorbis_CommentRead(vc, "", 0, ValuePtr, ValueSize)
        kzOgg_Vorbis_CommentClose(vc)
        ' The indexes follow the order of vcn: 0 album, 1 artist, 2 comment, 3 date as Year, 4
        ' title, 5 track number, 6 genre.
        Dim RetVal As TagInfo
        RetVal.Album = vcn(0)
        RetVal.Artist = vcn(1)
        RetVal.Comment = vcn(2)
        RetVal.Year = vcn(3)
        RetVal.Title = vcn(4)
        RetVal.TrackNo = vcn(5)
        RetVal.Genre = vcn(6)
        Return RetVal
    End Function
    '<-- WaveTag -->
    Public Function ReadListChunk() As TagInfo
        Dim BR As New BinaryReader(New FileInfo(FileName).OpenRead)
        Dim tag As TagInfo
        Dim ChunkSize As Integer
        Dim ChunkID As String
        Dim Data As String
        Dim ListChunkPos As Int32
        ' When a LIST is found, the shared stream is left just after the "LIST" ID, so the next
        ' Int32 read is its size.
        If RiffHasListChunk(BR.BaseStream, ListChunkPos) = False Then
            BR.Close()
            Return tag
        End If
        ' Reads the LIST size, which bounds the entries, then the "INFO" form type.
        ChunkSize = BoundedChunkSize(BR.BaseStream, BR.ReadInt32)
        ' ListEndPos is measured from just after the size field, so it covers the "INFO" form type
        ' and all entries.
        Dim ListEndPos As Long = BR.BaseStream.Position + ChunkSize
        ChunkID = New String(BR.ReadChars(4))
        ' Entries are read until fewer than 8 bytes (an ID plus a size) remain in the LIST.
        Do
            ChunkID = New String(BR.ReadChars(4))
            ChunkSize = BoundedChunkSize(BR.BaseStream, BR.ReadInt32)
            ' RIFF data is word-aligned, so an odd size also consumes the pad byte. A size of 5
            ' reads 6 bytes, and NTrim strips the NUL padding.
            If ChunkSize Mod 2 = 1 Then
                ChunkSize += 1
            End If
            Data = NTrim(System.Text.Encoding.Default.GetString(BR.ReadBytes(ChunkSize)))
            Select Case ChunkID
                Case "ISBJ"
                    tag.Title = Data
                ' ISBJ and INAM both map to Title, so whichever of them comes later in the LIST
                ' wins.
                Case "INAM"
                    tag.Title = Data
                Case "IART"
                    tag.Artist = Data
                Case "IPRD"
                    tag.Album = Data
                Case "ICMT"
                    tag.Comment = Data
                Case "ICRD"
                    tag.Year = Data
                Case "IGNR"
                    tag.Genre = Data

            End Select
        Loop While BR.BaseStream.Position + 4 + 4 <= ListEndPos
        BR.Close()
        Return tag
    End Function
    Public Sub WriteListChunk(ByVal Tag As TagInfo)
        Dim BW As BinaryWriter
        Dim Dat As Byte()
        Dim ListChunkPos As Integer
        ' Each ID is followed by its value. ISBJ and INAM both receive Title, so the read side
        ' gets the title from either one.
        Dim TagText As String() = {"ISBJ", Tag.Title, "INAM", Tag.Title, "IART", Tag.Artist, "IPRD", Tag.Album, "IGNR", Tag.Genre, "ICRD", Tag.Year, "ICMT", Tag.Comment}
        Dim DataLen As Int32
        Dim Rest As Byte() = {}
        Dim CheckStream As Stream = New FileInfo(FileName).OpenRead
        Dim RetSearch As Boolean = RiffHasListChunk(CheckStream, ListChunkPos)
        If RetSearch = True Then
            ' Every chunk after the old LIST (the audio too, when the LIST comes first) is kept
            ' and written again after the new one.
            Dim CheckReader As New BinaryReader(CheckStream)
            ' This jumps past the old LIST by its stored size and captures every byte after it
            ' into Rest, so it can be written back after the new LIST.
            CheckStream.Position = ListChunkPos + 8 + BoundedChunkSize(CheckStream, CheckReader.ReadInt32)
            Rest = CheckReader.ReadBytes(CInt(CheckStream.Length - CheckStream.Position))
        End If
        CheckStream.Close()
        If RetSearch = True Then
            ' OpenWrite does not truncate, so the audio and the chunks before ListChunkPos stay as
            ' they are.
            BW = New BinaryWriter(New FileInfo(FileName).OpenWrite)
            BW.BaseStream.Position = ListChunkPos
            ' Truncating at the old LIST drops it and everything after it, so the new LIST
            ' takes its place and the rest follows.
            BW.BaseStream.SetLength(BW.BaseStream.Position)
        Else
            BW = New BinaryWriter(New FileInfo(FileName).OpenWrite)
            ' Without a LIST, writing starts after the last chunk.
            BW.BaseStream.Position = ListChunkPos
        End If
        ' With every field empty, the file is left without a LIST. If one existed, it has
        ' already been cut off above, and the RIFF size counts what is left.
        If Tag.Title = "" And Tag.Artist = "" And Tag.Album = "" And Tag.Genre = "" And Tag.Year = "" And Tag.Comment = "" Then
            ' Rest has to be written back here, because the truncation at the old LIST also
            ' removed any chunks that followed it.
            If RetSearch = True Then
                BW.Write(Rest)
                BW.BaseStream.Position = 4
                BW.Write(CInt(BW.BaseStream.Length - 8))
            End If
            BW.Close()
            Exit Sub
        End If
        BW.Write("LIST".ToCharArray)
        ' A 4-byte placeholder for the LIST size, patched once all entries are written.
        BW.Write(0)
        BW.Write("INFO".ToCharArray)
        ' TagText has 16 elements, so GetUpperBound(0) \ 2 is 7 and a runs over the 8 ID/value
        ' pairs. Pairs whose value is empty are skipped.
        For a = 0 To TagText.GetUpperBound(0) \ 2
            If TagText(a * 2 + 1) <> "" Then
                BW.Write(TagText(a * 2).ToCharArray)
                Dat = System.Text.Encoding.Default.GetBytes(TagText(a * 2 + 1))
                DataLen = Dat.Length
                ' Odd-length data gets one zero byte appended by ReDim Preserve, and the stored
                ' size counts it. For "Abc", 3 bytes become {A,b,c,0} with size 4, which matches
                ' the reader's even rounding.
                If DataLen Mod 2 = 1 Then
                    DataLen += 1
                    ReDim Preserve Dat(Dat.Length)
                End If
                BW.Write(DataLen)
                BW.Write(Dat)
            End If
        Next
        ' The LIST size excludes its own 8-byte header. A LIST starting at 1000 and ending at 1030
        ' stores 22 (the "INFO" form type plus the entries).
        Dim ChunkEndPos As Integer = BW.BaseStream.Position
        BW.Write(Rest)
        BW.BaseStream.Position = ListChunkPos + 4
        BW.Write(ChunkEndPos - ListChunkPos - 8)
        BW.BaseStream.Position = 4
        ' The RIFF size at offset 4 is patched last, as the full file length minus the 8 bytes of
        ' "RIFF" and the size itself.
        BW.Write(CInt(BW.BaseStream.Length - 8))
        BW.Close()
    End Sub
    Public Function RiffHasListChunk(ByVal Stream As Stream, ByRef ListStartPos As Integer) As Boolean
        Try
            Dim BR As New BinaryReader(Stream)
            ' Walks the chunks after "RIFF", its size and "WAVE", however long the fmt chunk is
            ' and whatever other chunks come before or after the data. ListStartPos becomes the
            ' start of the first LIST of form INFO, before or after the data; without one, the
            ' end of the last chunk, which WriteListChunk uses as its insert point.
            BR.BaseStream.Position = 12
            ' The loop goes on only while a full 8-byte chunk header (an ID plus a size) fits
            ' before the end of the stream.
            Do While BR.BaseStream.Position + 8 <= BR.BaseStream.Length
                ListStartPos = CInt(BR.BaseStream.Position)
                Dim ChunkID As String = New String(BR.ReadChars(4))
                Dim ChunkSize As Integer = BoundedChunkSize(BR.BaseStream, BR.ReadInt32)
                ' AndAlso reads the form type only for LIST chunks, so a LIST of another form is
                ' skipped like any other chunk.
                If ChunkID = "LIST" AndAlso New String(BR.ReadChars(4)) = "INFO" Then
                    ' The position is left on the LIST size field, which both callers read next.
                    ' The reader is not closed here, so the caller's stream stays open.
                    BR.BaseStream.Position = ListStartPos + 4
                    Return True
                End If
                ' The next chunk starts 8 header bytes plus the stored size after this one. The
                ' size is clamped, so a bad size ends the walk at end of file.
                BR.BaseStream.Position = ListStartPos + 8 + ChunkSize
            Loop
            ListStartPos = CInt(BR.BaseStream.Position)
            ' Closing the reader also closes the passed stream. Callers only close it again after
            ' a False result.
            BR.Close()
        Catch
            Return False
        End Try
        Return False
    End Function
    'WMA Tag Support.
    Public Function ReadWMMetaData() As TagInfo
        ' beta.
        On Error Resume Next
        Dim Meta As New MetaEditor
        Dim Editor As IWMMetadataEditor
        Dim BufStr As String
        Dim Editor3 As IWMHeaderInfo3
        ' The editor is opened on the file and cast to IWMHeaderInfo3 so that attributes can be
        ' read by name. Under Resume Next, a failure at any step only leaves the affected fields
        ' unset.
        MetaEditor.WMCreateEditor(Editor)
        Editor.Open(FileName)
        Editor3 = Editor
        With Meta
            ReadWMMetaData.Album = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "WM/AlbumTitle", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
            ReadWMMetaData.Artist = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "Author", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
            ReadWMMetaData.Comment = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "Description", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
            ReadWMMetaData.Genre = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "WM/Genre", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
            ReadWMMetaData.Title = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "Title", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
            BufStr = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "WM/Track", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
            ' WM/Track is used only when it is numeric; otherwise WM/TrackNumber is tried. If
            ' neither is numeric, TrackNo stays Nothing.
            If IsNumeric(BufStr) Then
                ReadWMMetaData.TrackNo = BufStr
            Else
                ' Windows Media Player 9
                BufStr = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "WM/TrackNumber", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
                If IsNumeric(BufStr) Then
                    ReadWMMetaData.TrackNo = BufStr
                End If
            End If
            ReadWMMetaData.Year = Me.NTrim(.GetStringAttributeByName(Editor3, 0, "WM/Year", WMT_ATTR_DATATYPE.WMT_TYPE_STRING))
        End With
        Editor.Close()
        Editor = Nothing
        Meta = Nothing
        Editor3 = Nothing
    End Function
    Public Sub WriteWMMetaData(ByVal Tag As TagInfo)
        Dim Editor As IWMMetadataEditor
        Dim Editor3 As IWMHeaderInfo3
        Dim MetaBuff() As Byte
        MetaEditor.WMCreateEditor(Editor)
        Editor.Open(FileName)
        Editor3 = Editor
        With Tag
            ' Only non-empty fields are set, so an attribute whose field is empty keeps its
            ' existing value in the file.
            If .Album <> "" Then
                MetaBuff = System.Text.Encoding.Unicode.GetBytes(.Album)
                Editor3.SetAttribute(0, "WM/AlbumTitle", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
            End If
            If .Artist <> "" Then
                MetaBuff = System.Text.Encoding.Unicode.GetBytes(.Artist)
                Editor3.SetAttribute(0, "Author", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
            End If
            If .Comment <> "" Then
                MetaBuff = System.Text.Encoding.Unicode.GetBytes(.Comment)
                Editor3.SetAttribute(0, "Description", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
            End If
            If .Genre <> "" Then
                MetaBuff = System.Text.Encoding.Unicode.GetBytes(.Genre)
                Editor3.SetAttribute(0, "WM/Genre", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
            End If
            If .Title <> "" Then
                MetaBuff = System.Text.Encoding.Unicode.GetBytes(.Title)
                Editor3.SetAttribute(0, "Title", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
            End If
            If .TrackNo <> "" Then
                ' Only WM/TrackNumber is written. ReadWMMetaData prefers WM/Track when it holds a
                ' number, so this value is seen there only when WM/Track is absent or not numeric.
                MetaBuff = System.Text.Encoding.Unicode.GetBytes(.TrackNo)
                ' Windows Media Player 9
                Editor3.SetAttribute(0, "WM/TrackNumber", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
            End If
            If .Year <> "" Then
                MetaBuff = System.Text.Encoding.Unicode.GetBytes(.Year)
                Editor3.SetAttribute(0, "WM/Year", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
            End If
        End With
        ' A fixed tool-name string is written as the WM/ToolName attribute on every save.
        MetaBuff = System.Text.Encoding.Unicode.GetBytes("AudioEncoder Copyright(c) 1999-2003 Taro Example")
        Editor3.SetAttribute(0, "WM/ToolName", WMT_ATTR_DATATYPE.WMT_TYPE_STRING, MetaBuff, MetaBuff.Length)
        ' Flush is called before Close so that the attribute changes are written into the file.
        Editor.Flush()
        Editor.Close()
    End Sub

    'ID3Tag
    Public Function ReadID3Tag() As TagInfo
        Dim ID3 As New id3
        ' CheckTag decides which reader applies; none or err returns the default structure, with
        ' fields Nothing.
        Dim TagVer As id3.TagVersion = ID3.CheckTag(FileName)
        If TagVer = id3.TagVersion.none Or TagVer = id3.TagVersion.err Then
            Return Nothing
        End If
        Dim LoadTag As id3.ID3Tag
        ' Version 2.2 and 2.3 tags go to the v2 reader, while 1.0 and 1.1 pass their version to
        ' the v1 reader.
        If TagVer = id3.TagVersion.tagVer22 Or TagVer = id3.TagVersion.tagVer23 Then
            LoadTag = ID3.ReadId3v2(FileName)
        ElseIf TagVer = id3.TagVersion.tagVer10 Or TagVer = id3.TagVersion.tagVer11 Then
            LoadTag = ID3.ReadId3v1(FileName, TagVer)
        End If

        ReadID3Tag.Album = NTrim(LoadTag.album)
        ReadID3Tag.Artist = NTrim(LoadTag.artist)
        ReadID3Tag.Comment = NTrim(LoadTag.comment)
        ReadID3Tag.Genre = NTrim(LoadTag.genre)
        ReadID3Tag.Title = NTrim(LoadTag.title)
        ReadID3Tag.TrackNo = NTrim(LoadTag.track)
        ReadID3Tag.Year = NTrim(LoadTag.year)
        ID3 = Nothing
    End Function
    Public Sub WriteID3Tag(ByVal Tag As TagInfo)
        Dim ID3 As New id3
        Dim Info As New id3.ID3Tag
        Dim GenreIndex As Integer
        With Info
            .album = Tag.Album
            .artist = Tag.Artist
            .comment = Tag.Comment
            .genre = Tag.Genre
            ' The genre name is looked up in GenreList's array, and its index becomes the numeric
            ' genre. A name that is not found gets the fixed number 148.
            GenreIndex = Array.IndexOf(GenreList.GetGenreArray, Tag.Genre)
            If GenreIndex >= 0 Then
                .genreNum = CType(GenreIndex, Byte)
            Else
                .genreNum = 148
            End If
            .title = Tag.Title
            .track = Tag.TrackNo
            .year = Tag.Year
        End With
        ' All existing tags are removed first, then a v2 and a v1 tag are written from the same
        ' data.
        ID3.DeleteAllTag(FileName)
        ID3.SaveId3v2(FileName, Info)
        ID3.SaveId3v1(FileName, Info)
        ID3 = Nothing
    End Sub
    'ApeTag
    Public Function ReadApeTag() As TagInfo
        Dim ApeHandle As IntPtr
        Dim ApeFields As String() = {"Album", "Artist", "Comment", "Genre", "Title", "Track", "Year"}
        Dim ValuePtr As IntPtr
        Dim ValueSize As Integer
        Dim RetVal As TagInfo
        Try
            ' A True init result returns early; the Finally block still runs and calls the free
            ' and close functions.
            If kzAPE_TagReaderInit(ApeHandle, FileName) Then Return Nothing
            For a = 0 To ApeFields.GetUpperBound(0)
                ' The ApeFields array is reused in place: a zero result means success, and its
                ' bytes are decoded with the system default encoding. Any other result leaves "".
                If kzAPE_TagReaderReadTag(ApeHandle, ApeFields(a), ValuePtr, ValueSize) = 0 Then
                    ApeFields(a) = ""
                    If ValueSize > 0 Then
                        Dim ValueBytes(ValueSize - 1) As Byte
                        System.Runtime.InteropServices.Marshal.Copy(ValuePtr, ValueBytes, 0, ValueSize)
                        ApeFields(a) = System.Text.Encoding.Default.GetString(ValueBytes)
                    End If
                Else
                    ApeFields(a) = ""
                End If
            Next

            RetVal.Album = ApeFields(0)
            RetVal.Artist = ApeFields(1)
            RetVal.Comment = ApeFields(2)
            RetVal.Genre = ApeFields(3)
            RetVal.Title = ApeFields(4)
            RetVal.TrackNo = ApeFields(5)
            RetVal.Year = ApeFields(6)
        Finally
            kzAPE_FreePointer(ValuePtr)
            kzAPE_TagReaderClose(ApeHandle)
        End Try
        Return RetVal
    End Function
    Public Sub WriteApeTag(ByVal Tag As TagInfo)
        Dim ApeHandle As IntPtr
        If kzAPE_TagReaderInit(ApeHandle, FileName) Then Exit Sub
        ' The tag is cleared, then all seven fields are added, empty ones included. This differs
        ' from the Vorbis and FLAC writers, which skip empty values.
        kzAPE_TagReaderClearTag(ApeHandle)
        kzAPE_TagReaderAddField(ApeHandle, "Album", Tag.Album)
        kzAPE_TagReaderAddField(ApeHandle, "Artist", Tag.Artist)
        kzAPE_TagReaderAddField(ApeHandle, "Comment", Tag.Comment)
        kzAPE_TagReaderAddField(ApeHandle, "Genre", Tag.Genre)
        kzAPE_TagReaderAddField(ApeHandle, "Title", Tag.Title)
        kzAPE_TagReaderAddField(ApeHandle, "Track", Tag.TrackNo)
        kzAPE_TagReaderAddField(ApeHandle, "Year", Tag.Year)
        kzAPE_TagReaderSave(ApeHandle)
        kzAPE_TagReaderClose(ApeHandle)
    End Sub
    Public Function ReadMidiTag() As TagInfo
        Dim FI As New FileInfo(FileName)
        Dim Reader As New BinaryReader(FI.OpenRead)
        Dim ChunkData() As Byte
        Dim TrackNameEvent() As Byte = {&HFF, &H3}
        ' The whole file is loaded into memory so that the searches below can work on a single
        ' byte array.
        ChunkData = Reader.ReadBytes(Reader.BaseStream.Length)
        Reader.Close()
        Reader = Nothing
        ' The search for the FF 03 track-name event starts at the first "MTrk" track chunk. With
        ' no MTrk, ChunkHead stays -1 and Title is left Nothing.
        Dim MTrkPoint As Integer = ByteArraySearch(ChunkData, System.Text.Encoding.Default.GetBytes("MTrk"), 0)
        Dim ChunkHead As Integer = -1
        If MTrkPoint >= 0 Then
            ChunkHead = ByteArraySearch(ChunkData, TrackNameEvent, MTrkPoint)
        End If
        Dim RetTag As TagInfo
        If ChunkHead > 0 AndAlso ChunkHead + 2 < ChunkData.Length Then
            ' The byte after FF 03 is taken as the name length, clamped to the bytes left. FF 03
            ' 05 followed by "Hello" gives the title "Hello".
            Dim Len As Integer = Math.Min(ChunkData(ChunkHead + 2), ChunkData.Length - ChunkHead - 3)
            RetTag.Title = NTrim(System.Text.Encoding.Default.GetString(ChunkData, ChunkHead + 3, Len))
        End If
        Return RetTag
    End Function
    'FLAC
    Public Function ReadFLACTag() As TagInfo
        Dim vcn As String() = {"ALBUM", "ARTIST", "COMMENT", "DATE", "TITLE", "TRACKNUMBER", "GENRE"}
        Dim TempByteArray() As Byte
        Dim FLACHandle As IntPtr
        FLACHandle = IntPtr.Zero
        Try
            If kzFLAC_TagMgrOpen(FLACHandle, FileName) = 0 Then
                For i = 0 To vcn.Length - 1
                    ' A fresh 512-byte buffer is used for each field, so no text is left over from
                    ' the previous read.
                    ReDim TempByteArray(511)
                    If kzFLAC_TagMgrRead(FLACHandle, vcn(i), TempByteArray) = 0 Then
                        ' The buffer is NUL-padded; NTrim removes the padding, and the text after
                        ' the first "=" is kept. With no "=", IndexOf gives -1 and the whole
                        ' string is kept.
                        vcn(i) = NTrim(System.Text.Encoding.UTF8.GetString(TempByteArray))
                        vcn(i) = vcn(i).Substring(vcn(i).IndexOf("=") + 1)
                    Else
                        vcn(i) = ""
                    End If
                Next
                kzFLAC_TagMgrClose(FLACHandle)
            Else
                ' If open fails, the array is replaced by seven Nothing entries, so the Finally
                ' block still has indexes 0 to 6 to copy.
                ReDim vcn(6)
            End If
        Finally
            ' This runs even when an exception escapes, so the function's return value always has
            ' its fields assigned from vcn.
            With ReadFLACTag
                .Album = vcn(0)
                .Artist = vcn(1)
                .Comment = vcn(2)
                .Year = vcn(3)
                .Title = vcn(4)
                .TrackNo = vcn(5)
                .Genre = vcn(6)
            End With
        End Try
    End Function
    Public Sub WriteFLACTag(ByVal Tag As TagInfo)
        Dim vcn As String() = {"ALBUM", "ARTIST", "COMMENT", "DATE", "TITLE", "TRACKNUMBER", "GENRE"}
        Dim vcd As String() = {Tag.Album, Tag.Artist, Tag.Comment, Tag.Year, Tag.Title, Tag.TrackNo, Tag.Genre}
        Dim FLACHandle As IntPtr
        Dim TempByteArray() As Byte
        Dim Result As Integer
        Dim Failed As String = ""
        FLACHandle = IntPtr.Zero
        ' A nonzero open result is treated as failure, and the method returns without changing the
        ' file or raising.
        If kzFLAC_TagMgrOpen(FLACHandle, FileName) Then Exit Sub
        ' Existing comments are deleted and a new block is created, so empty fields are
        ' dropped. Each step's return code is printed to the console; a failed step (Delete
        ' gives the number removed, below zero on failure, the others nonzero) skips the save,
        ' and raises once the handle is closed.
        Result = kzFLAC_TagMgrDeleteAll(FLACHandle)
        Console.WriteLine("DELETE:" & CStr(Result))
        If Result < 0 Then Failed = "DELETE:" & CStr(Result)
        Result = kzFLAC_TagMgrCreate(FLACHandle)
        Console.WriteLine("CREATE:" & CStr(Result))
        If Result <> 0 Then Failed = "CREATE:" & CStr(Result)
        For i = 0 To vcn.Length - 1
            ' Nothing values are skipped here because the string operations below would fail on
            ' them.
            If vcd(i) Is Nothing Then Continue For
            If vcd(i) <> "" Then
                vcd(i) = vcd(i).Replace("=", "-")
                ' Fields are built as NAME=value in UTF-8 with a trailing NUL, and any "=" in the
                ' value is replaced by "-", as in WriteVorbisTag.
                TempByteArray = System.Text.Encoding.UTF8.GetBytes(vcn(i) & "=" & vcd(i) & vbNullChar)
                Result = kzFLAC_TagMgrAddField(FLACHandle, TempByteArray)
                Console.WriteLine("Add:(" & i & "/" & vcn.Length - 1 & ")" & CStr(Result))
                If Result <> 0 Then Failed = "Add:" & vcn(i) & ":" & CStr(Result)
            End If
        Next
        ' Failed keeps only the text of the last step that failed. Any failure means the save is
        ' skipped.
        If Failed = "" Then
            Result = kzFLAC_TagMgrSave(FLACHandle)
            Console.WriteLine("SAVE:" & CStr(Result))
            If Result <> 0 Then Failed = "SAVE:" & CStr(Result)
        End If
        ' Errors from close are swallowed, so that a recorded failure is still raised afterwards.
        Try
            kzFLAC_TagMgrClose(FLACHandle)
        Catch
        End Try
        If Failed <> "" Then Throw New IOException(FileName & " " & Failed)
    End Sub

    'Reserved Sub
    Private Function BoundedChunkSize(ByVal Stream As Stream, ByVal Size As Integer) As Integer
        ' The size is clamped to the bytes left from the current position. At position 100 in a
        ' 150-byte stream, a size of 80 or of -3 gives 50, while 20 stays 20.
        Dim Remaining As Long = Math.Max(0L, Stream.Length - Stream.Position)
        If Size < 0 OrElse Size > Remaining Then
            Return CInt(Math.Min(Remaining, Integer.MaxValue - 1))
        End If
        Return Size
    End Function
    Private Function StrToBytes(ByVal Text As String) As Byte()
        ' Uses the system default encoding, so bytes written by TwinVQ tags depend on the
        ' machine's code page.
        Return System.Text.Encoding.Default.GetBytes(Text)
    End Function
    Private Function BytesToInt32(ByVal Bytes() As Byte, Optional ByVal BitReverse As Boolean = False) As Int32
        ' Array.Reverse works in place, so the caller's array comes back reversed. Callers that
        ' reuse the array afterwards must allow for this.
        If BitReverse Then
            Array.Reverse(Bytes)
        End If
        Return BitConverter.ToInt32(Bytes, 0)
    End Function
    Private Function BytesToInt16(ByVal Bytes() As Byte, Optional ByVal BitReverse As Boolean = False) As Int16
        If BitReverse Then
            Array.Reverse(Bytes)
        End If
        Return BitConverter.ToInt16(Bytes, 0)
    End Function
    Private Function Int32ToBytes(ByVal Data As Int32) As Byte()
        Dim RetBytes(3) As Byte
        ' The value is split into 4 bytes, lowest first. 300 gives {44,1,0,0}.
        RetBytes(3) = CType(Data \ &H1000000, Byte)
        Data -= RetBytes(3) * &H1000000
        RetBytes(2) = CType(Data \ &H10000, Byte)
        Data -= RetBytes(2) * &H10000
        RetBytes(1) = CType(Data \ &H100, Byte)
        Data -= RetBytes(1) * &H100
        RetBytes(0) = CType(Data Mod &H100, Byte)
        Return RetBytes
    End Function
    Private Function Int16ToBytes(ByVal Data As Int16) As Byte()
        Dim RetBytes(1) As Byte
        ' Unlike Int32ToBytes, the high byte comes first. 2003 gives {7,211}.
        RetBytes(0) = CType(Data \ &H100, Byte)
        RetBytes(1) = CType(Data Mod &H100, Byte)
        Return RetBytes
    End Function
    Private Function NTrim(ByVal Text As String) As String
        ' Nothing and "" both give "". Otherwise whitespace is trimmed, then NUL characters, so "
        ' Abc" followed by two NULs becomes "Abc".
        If Text = "" Or Text Is Nothing Then Return ""
        Text = Text.Trim()
        Text = Text.Trim(Char.MinValue)
        Return Text
    End Function

    Private Function ByteArraySearch(ByRef bytArray() As Byte, ByRef bytSearchArray() As Byte, ByVal startIndex As Integer) As Integer
        ' A simple forward search that returns the first index at or after startIndex where the
        ' whole pattern matches, or -1. A pattern longer than the array, or an empty pattern, also
        ' gives -1.
        For idx = startIndex To bytArray.Length - bytSearchArray.Length
            For btx = 0 To bytSearchArray.Length - 1
                If bytArray(idx + btx) <> bytSearchArray(btx) Then
                    Exit For
                End If
                If btx = bytSearchArray.Length - 1 Then
                    Return idx
                End If
            Next
        Next
        Return -1
    End Function
    ''' <summary>
    ''' A value type holding the seven text fields. Its default value has every field Nothing, which
    ''' is what the readers' "Return Nothing" produces.
    ''' </summary>
    Public Structure TagInfo
        Public Title As String
        Public Artist As String
        Public Album As String
        Public Comment As String
        Public Year As String
        Public TrackNo As String
        Public Genre As String
        Public Sub New(ByVal szTitle As String, ByVal szArtist As String, ByVal szAlbum As String, _
                    ByVal szComment As String, ByVal szYear As String, ByVal szTrackNo As String, ByVal szGenre As String)
            Title = szTitle
            Artist = szArtist
            Album = szAlbum
            Comment = szComment
            Year = szYear
            TrackNo = szTrackNo
            Genre = szGenre
        End Sub
    End Structure
End Class
