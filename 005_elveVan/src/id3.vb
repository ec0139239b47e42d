''' <summary>
''' Reads, writes and removes ID3 tags in audio files: the 128-byte version 1 block at the end of
''' the file and the version 2 tag at its start. CheckTag tells which kind is present, and its
''' TagVersion result picks between ReadId3v1, which also takes it to choose the comment layout, and
''' ReadId3v2; both fill an ID3Tag. SaveId3v1 appends a block. SaveId3v2 writes a version 2.3 tag,
''' built through CreateTextFrame and WriteFrame, ahead of the file's bytes into a temp file that
''' then replaces the original. The delete methods truncate or rewrite the file, and the integer
''' helpers convert sync-safe and big-endian sizes. Every method opens and closes its own streams,
''' and no state is kept between calls.
''' </summary>
Public Class id3
    ''' <summary>
    ''' CheckTag returns these values, and the save and delete methods test for them. A version byte
    ''' of 3 or more, 4 included, maps to tagVer23, and err means reading the file threw.
    ''' </summary>
    Public Enum TagVersion
        tagVer10 = 0
        tagVer11 = &H1
        tagVer22 = &H4
        tagVer23 = &H5
        none = &HA
        err = &H14
    End Enum

    ''' <summary>
    ''' Text fields of a frame or field that is not found stay Nothing. For version 1, track holds
    ''' the track byte in decimal text.
    ''' </summary>
    Public Structure ID3Tag
        Dim version As Byte
        Dim subversion As Byte
        Dim flag As ID3Flag
        ''' <summary>
        ''' The tag size from the version 2 header, which does not count the 10-byte header itself.
        ''' </summary>
        Dim size As Long
        Dim crcData As Long
        Dim title As String
        Dim artist As String
        Dim album As String
        Dim year As String
        Dim comment As String
        Dim track As String
        Dim genre As String
        Dim genreNum As Byte
        Dim encoding As Byte
    End Structure

    ''' <summary>
    ''' ReadId3v2 fills the first three members from bits 7, 6 and 5 of the header's flags byte.
    ''' </summary>
    Public Structure ID3Flag
        Dim unsynchronisation As Boolean
        Dim extendheader As Boolean
        Dim experimental As Boolean
        Dim crc As Boolean
        Dim Compress As Boolean
    End Structure

    ''' <summary>
    ''' SetFrameFlag fills this from the two flag bytes that follow a version 2.3 frame size.
    ''' </summary>
    Public Structure ID3v2FrameFlags
        Dim fsTagCopy As Boolean
        Dim fsAudioCopy As Boolean
        Dim fsReadOnly As Boolean
        Dim ffGroupFrame As Boolean
        Dim ffCompressedFrame As Boolean
        Dim ffEncryptFrame As Boolean
        Dim ffUnSynchronizeFrame As Boolean
    End Structure

    ''' <summary>
    ''' Looks only at the start of the file and, failing that, at its last 128 bytes, and returns at
    ''' the first decision.
    ''' </summary>
    Public Function CheckTag(ByRef FileName As String) As TagVersion
        Dim Reader As System.IO.BinaryReader
        Try
            Reader = New System.IO.BinaryReader(New System.IO.FileInfo(FileName).OpenRead)
            ' When the file starts with "ID3" its end is never examined, so a file carrying both
            ' kinds is reported as version 2; DeleteAllTag depends on this.
            If System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(3)) = "ID3" Then
                ' The byte after "ID3" is the major version: 2 gives tagVer22, 3 and 4 give
                ' tagVer23, and 0 or 1 gives none.
                Select Case Reader.ReadByte
                    Case 2
                        CheckTag = TagVersion.tagVer22
                    Case Is >= 3
                        CheckTag = TagVersion.tagVer23
                    Case Else
                        CheckTag = TagVersion.none
                End Select
            ElseIf Reader.BaseStream.Length >= 128 Then
                Reader.BaseStream.Seek(-128, System.IO.SeekOrigin.End)
                If System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(3)) = "TAG" Then
                    ' The block starts 128 bytes before the end and 3 bytes of "TAG" are already
                    ' read, so this seek lands on byte 125 of the block, the zero before the track
                    ' byte. A zero there classes the block as tagVer11, anything else as tagVer10.
                    Reader.BaseStream.Seek(122, System.IO.SeekOrigin.Current)
                    If Reader.ReadByte = 0 Then
                        CheckTag = TagVersion.tagVer11
                    Else
                        CheckTag = TagVersion.tagVer10
                    End If
                Else
                    CheckTag = TagVersion.none
                End If
            Else
                CheckTag = TagVersion.none
            End If
        Catch
            ' Any exception lands here, for example a missing file, or a file holding only the 3
            ' bytes "ID3", where ReadByte runs past the end.
            CheckTag = TagVersion.err
        Finally
            ' Reader is still Nothing when OpenRead threw, so Close is called only on a reader
            ' that was opened.
            If Not Reader Is Nothing Then Reader.Close()
            Reader = Nothing
            GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' Reads the block in the last 128 bytes as 3 + 30 + 30 + 30 + 4 bytes, then either a 30-byte
    ''' comment or a 28-byte comment, a skipped byte and a track byte, then one genre byte.
    ''' </summary>
    Public Function ReadId3v1(ByRef FileName As String, ByVal TagVer As TagVersion) As ID3Tag
        Dim Reader As System.IO.BinaryReader
        Dim Info As New ID3Tag
        Try
            Reader = New System.IO.BinaryReader(New System.IO.FileInfo(FileName).OpenRead)
            ' A file shorter than 128 bytes makes this seek throw, and the Catch then returns
            ' Nothing.
            Reader.BaseStream.Seek(-128, System.IO.SeekOrigin.End)
            If System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(3)) <> "TAG" Then
                ' Nothing here is the default ID3Tag with every string Nothing and every number 0;
                ' the Finally still closes the reader.
                Return Nothing
            End If
            Info.title = System.Text.Encoding.Default.GetString(Reader.ReadBytes(30))
            Info.artist = System.Text.Encoding.Default.GetString(Reader.ReadBytes(30))
            Info.album = System.Text.Encoding.Default.GetString(Reader.ReadBytes(30))
            Info.year = System.Text.Encoding.Default.GetString(Reader.ReadBytes(4))
            ' Only tagVer10 reads a 30-byte comment. Any other value, none and err included, is
            ' read with the 1.1 layout.
            If TagVer = TagVersion.tagVer10 Then
                Info.comment = System.Text.Encoding.Default.GetString(Reader.ReadBytes(30))
            Else
                Info.comment = System.Text.Encoding.Default.GetString(Reader.ReadBytes(28))
                Reader.BaseStream.Seek(1, System.IO.SeekOrigin.Current)
                ' The track byte goes into text as a decimal number, so byte 7 gives "7" and a 0
                ' byte gives "0".
                Info.track = CStr(Reader.ReadByte())
            End If
            Info.genreNum = Reader.ReadByte()
            'ヌル文字で分割
            Info.album = CStr(Info.album.Split(Chr(0)).GetValue(0)).Trim
            Info.artist = CStr(Info.artist.Split(Chr(0)).GetValue(0)).Trim
            Info.comment = CStr(Info.comment.Split(Chr(0)).GetValue(0)).Trim
            Info.title = CStr(Info.title.Split(Chr(0)).GetValue(0)).Trim
            Info.year = CStr(Info.year.Split(Chr(0)).GetValue(0)).Trim
            ' Genre numbers 148 to 247 have no name and give an empty string.
            Info.genre = GenreNumToName(Info.genreNum)
        Catch
            Return Nothing
        Finally
            If Not Reader Is Nothing Then Reader.Close()
            Reader = Nothing
            GC.Collect()
        End Try

        Return Info
    End Function

    ''' <summary>
    ''' Returns whatever fields were read before any failure, since the Catch is empty and the genre
    ''' step and Close still run after it.
    ''' </summary>
    Public Function ReadId3v2(ByRef FileName As String) As ID3Tag
        Dim Reader As System.IO.BinaryReader
        Dim Info As New ID3Tag
        Dim Flag As Byte
        Dim recsize As Integer
        Dim ext As Integer
        Dim Buffer() As Byte
        Dim tempString As String
        Dim Encode As System.Text.Encoding

        Try
            Reader = New System.IO.BinaryReader(New System.IO.FileInfo(FileName).OpenRead)
            ' The "ID3" marker is not checked; bytes 3 to 9 are taken as the header, so the result
            ' holds only for a file CheckTag reports as tagVer22 or tagVer23.
            Reader.BaseStream.Seek(3, System.IO.SeekOrigin.Begin)

            Info.version = Reader.ReadByte
            Info.subversion = Reader.ReadByte

            Flag = Reader.ReadByte
            Info.flag.unsynchronisation = CheckBit(Flag, 7)
            Info.flag.extendheader = CheckBit(Flag, 6)
            Info.flag.experimental = CheckBit(Flag, 5)

            ' For example, size bytes 00 00 07 68 give 1000, so the tag ends at file offset 1010.
            Info.size = ReadSyncSafeInt32(Reader)

            ' ext stays 0 unless this branch runs, which leaves the loop's end bound at size + 10.
            If Info.version >= 3 And Info.flag.extendheader = True Then
                recsize = ReadSyncSafeInt32(Reader)
                Reader.BaseStream.Seek(1, System.IO.SeekOrigin.Current)
                ext = ReadSyncSafeInt32(Reader)
                ' The reader ends recsize + 4 bytes past the start of the extended header: 4 for
                ' recsize, 1 skipped, 4 for ext, then recsize - 5 more.
                Reader.BaseStream.Seek(recsize - 5, System.IO.SeekOrigin.Current)
            End If

            ' Each pass reads one frame header and then its data or a seek past it, so the
            ' position always moves to the next frame.
            Do
                Dim FrameID As String
                Dim FrameSize As Integer
                Dim FrameFlags As ID3v2FrameFlags

                If Info.version >= 3 Then
                    FrameID = System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(4))
                    ' Version 2.4 stores the frame size sync-safe, 2.3 as a plain integer.
                    If Info.version >= 4 Then FrameSize = ReadSyncSafeInt32(Reader) Else FrameSize = ReadUnsyncInt32(Reader)
                    ' The two flag bytes are read to get past them to the frame data.
                    FrameFlags = SetFrameFlag(Reader.ReadByte, Reader.ReadByte)
                Else
                    ' A version 2.2 frame header is a 3-byte ID and a 3-byte big-endian size, with
                    ' no flag bytes.
                    FrameID = System.Text.Encoding.ASCII.GetString(Reader.ReadBytes(3))
                    FrameSize = ReadUnsyncInt24(Reader)
                End If

                ' A NUL where a frame ID should start is padding, such as the zeros SaveId3v2
                ' writes after its frames, and ends the scan.
                If FrameID.Chars(0) = Chr(0) Then Exit Do

                ' Frames of 131072 bytes or more are skipped by a seek rather than read; smaller
                ' frames other than text and comments are read and dropped.
                If FrameSize < 131072 Then
                    Buffer = Reader.ReadBytes(FrameSize)

                    'Unicode文字列
                    If FrameID.Substring(0, 1) = "T" Or _
                    FrameID = "COMM" Or FrameID = "COM" Then
                        ' A comment's 3-byte language code is ISO-8859-1 in every encoding, so its
                        ' text is decoded from byte 4 on.
                        Dim TextStart As Integer = 1
                        If FrameID = "COMM" Or FrameID = "COM" Then TextStart = 4
                        ' Byte 0 of the frame data is the text encoding. A value outside 0 to 3
                        ' leaves Encode Nothing, so GetString throws and the empty Catch ends the
                        ' scan with the fields filled so far.
                        Select Case Buffer(0)
                            Case 0
                                'ISO-8859-1
                                Encode = System.Text.Encoding.Default
                            Case &H1
                                'UTF-16(BOM): FE FF marks big-endian, FF FE or none little-endian
                                If Buffer.Length > TextStart + 1 AndAlso Buffer(TextStart) = &HFE AndAlso Buffer(TextStart + 1) = &HFF Then
                                    Encode = System.Text.Encoding.BigEndianUnicode
                                Else
                                    Encode = System.Text.Encoding.Unicode
                                End If
                            Case &H2
                                'UTF-16(BE)
                                Encode = System.Text.Encoding.BigEndianUnicode
                            Case &H3
                                'UTF-8
                                Encode = System.Text.Encoding.UTF8
                        End Select

                        ' Byte-order marks are dropped. A text frame's NUL terminator and padding go
                        ' too; a comment keeps its NULs, which part the description from the text.
                        tempString = Encode.GetString(Buffer, TextStart, Buffer.Length - TextStart).Replace(ChrW(&HFEFF), "").Trim
                        ' Text frames that WriteFrame padded to a multiple of 4 bytes decode with
                        ' trailing NUL characters, which this TrimEnd removes.
                        If TextStart = 1 Then tempString = tempString.TrimEnd(Chr(0)).Trim

                        Select Case FrameID
                            Case "TPE1", "TP1"
                                Info.artist = tempString.Trim
                            Case "TALB", "TAL"
                                Info.album = tempString.Trim
                            Case "TCON", "TCO"
                                Info.genre = tempString.Trim
                            Case "TIT2", "TT2"
                                Info.title = tempString.Trim
                            Case "TRCK", "TRK"
                                Info.track = tempString.Trim
                            Case "TYER", "TYE"
                                Info.year = tempString.Trim
                            Case "COMM", "COM"
                                ' The comment text follows a description and a NUL, so element 1
                                ' after splitting on NUL is the text itself.
                                Info.comment = CStr(tempString.Trim.Split(Chr(0)).GetValue(1))
                        End Select
                    End If
                Else
                    Reader.BaseStream.Seek(FrameSize, System.IO.SeekOrigin.Current)
                End If
                Buffer = Nothing
                tempString = Nothing
                FrameID = Nothing
                Encode = Nothing
            Loop While Reader.BaseStream.Position < Info.size + 10 - ext

        Catch

        End Try

        ' A genre such as "(17)Rock" names a version 1 genre number in parentheses; the number is
        ' turned into a name from GenreNumToName.
        If Not Info.genre Is Nothing AndAlso _
        Info.genre.Length >= 3 AndAlso _
        Info.genre.Substring(0, 1) = "(" Then
            Dim Tmp As String = ""
            Dim i As Integer
            ' Digits up to the ")" build Tmp, so "(17)Rock" gives "17", while any other character
            ' empties Tmp. "(RX)" therefore leaves Tmp empty and the genre text unchanged.
            For i = 1 To 3
                If IsNumeric(Info.genre.Substring(i, 1)) Then
                    Tmp &= Info.genre.Substring(i, 1)
                ElseIf Info.genre.Substring(i, 1) = ")" Then
                    Exit For
                Else
                    Tmp = ""
                End If
            Next
            ' Only numbers up to 255 are taken; "(999)" keeps its text. For "(17)Rock", genreNum
            ' becomes 17 and genre becomes "Rock".
            If Tmp <> "" And IsNumeric(Tmp) AndAlso CDbl(Tmp) <= 255 Then
                Info.genreNum = CByte(Tmp)
                Info.genre = GenreNumToName(CByte(Tmp))
            End If

        End If

        ' The Try has no Finally, so the reader is closed here. It is Nothing if opening the file
        ' failed.
        If Not Reader Is Nothing Then Reader.Close()
        Reader = Nothing
        GC.Collect()

        Return Info
    End Function

    ''' <summary>
    ''' Appends a new 128-byte block without looking for an old one. A text field that is
    ''' Nothing is written as an empty one.
    ''' </summary>
    Public Function SaveId3v1(ByRef FileName As String, ByRef TagInfo As ID3Tag) As Integer
        Dim Writer As System.IO.BinaryWriter
        Try
            ' OpenWrite keeps the existing contents, and the seek to the end makes the block an
            ' append.
            Writer = New System.IO.BinaryWriter(New System.IO.FileInfo(FileName).OpenWrite)
            Writer.BaseStream.Seek(0, System.IO.SeekOrigin.End)

            Writer.Write(System.Text.Encoding.Default.GetBytes("TAG"))
            Dim Buffer() As Byte
            ' Each text field is fitted to its width: ReDim Preserve pads shorter bytes with zeros
            ' and cuts longer ones at the byte limit, not at a character boundary.
            Buffer = System.Text.Encoding.Default.GetBytes(TagInfo.title & "")
            ReDim Preserve Buffer(29)
            Writer.Write(Buffer)

            Buffer = System.Text.Encoding.Default.GetBytes(TagInfo.artist & "")
            ReDim Preserve Buffer(29)
            Writer.Write(Buffer)

            Buffer = System.Text.Encoding.Default.GetBytes(TagInfo.album & "")
            ReDim Preserve Buffer(29)
            Writer.Write(Buffer)

            Buffer = System.Text.Encoding.Default.GetBytes(TagInfo.year & "")
            ReDim Preserve Buffer(3)
            Writer.Write(Buffer)

            Buffer = System.Text.Encoding.Default.GetBytes(TagInfo.comment & "")
            ' The comment gets 28 bytes so that the zero byte and the track byte complete the 1.1
            ' layout.
            ReDim Preserve Buffer(27)
            Writer.Write(Buffer)

            ' A track from 0 to 255 is written as a zero byte and then the track byte. CByte
            ' rounds, so "3.6" is stored as 4.
            If IsNumeric(TagInfo.track) Then
                If CDbl(TagInfo.track) >= 0 And CDbl(TagInfo.track) <= 255 Then
                    Writer.Write(CByte(0))
                    Writer.Write(CByte(TagInfo.track))
                Else
                    ' A track that is out of range or not numeric becomes two zero bytes, which
                    ' keeps the block at exactly 128 bytes.
                    Writer.Write(CShort(0))
                End If
            Else
                Writer.Write(CShort(0))
            End If
            Writer.Write(TagInfo.genreNum)
            ' Returns 0 on success and 1 after printing the message of any exception.
            Return 0
        Catch e As Exception
            Console.WriteLine(e.Message)
            Return 1
        Finally
            If Not Writer Is Nothing Then Writer.Close()
            Writer = Nothing
            GC.Collect()
        End Try
    End Function

    ''' <summary>
    ''' Returns an empty string on success, or the exception message after the temp file has been
    ''' removed.
    ''' </summary>
    Public Function SaveId3v2(ByRef FileName As String, ByRef TagInfo As ID3Tag) As String
        Dim Reader As System.IO.BinaryReader
        Dim Writer As System.IO.BinaryWriter
        Dim FromInfo As IO.FileInfo
        Dim ToInfo As IO.FileInfo
        Dim ToName As String = FileName & ".id3v2.write.temp"
        Dim CommentBuffer() As Byte
        Dim Buffer() As Byte
        Dim Max As Integer
        Dim Writed As Integer
        Dim TagSize As Integer

        Try
            FromInfo = New System.IO.FileInfo(FileName)
            ToInfo = New System.IO.FileInfo(ToName)
            Reader = New System.IO.BinaryReader(FromInfo.OpenRead)
            ' The tag and the copied file go to a temp file named after the original, which
            ' replaces it only after every write has succeeded.
            Writer = New System.IO.BinaryWriter(ToInfo.OpenWrite)

            Writer.Write(System.Text.Encoding.ASCII.GetBytes("ID3"))
            ' The header says version 3.0 with no flags. Writing the Integer 0 reserves 4 size
            ' bytes, which are filled in once the frames and padding are written.
            Writer.Write(CByte(3))      'Information Version
            Writer.Write(CByte(0))      'Sub Information Version
            Writer.Write(CByte(0))      'Flag
            Writer.Write(0)             'Size

            ' VB's string "<>" treats Nothing as "", so empty and missing fields both get no
            ' frame.
            If TagInfo.artist <> "" Then WriteFrame(Writer, "TPE1", CreateTextFrame(TagInfo.artist))
            If TagInfo.album <> "" Then WriteFrame(Writer, "TALB", CreateTextFrame(TagInfo.album))
            If TagInfo.title <> "" Then WriteFrame(Writer, "TIT2", CreateTextFrame(TagInfo.title))
            If TagInfo.track <> "" Then WriteFrame(Writer, "TRCK", CreateTextFrame(TagInfo.track))
            ' This frame is written on every save, whatever TagInfo holds.
            WriteFrame(Writer, "TSSE", CreateTextFrame("AudioEncoder Copyright(C) 1999-2003 Taro Sample."))

            ' The comment frame is the encoding byte 0, a 3-byte language code, a fixed
            ' description, a NUL, the comment and a NUL. A 12-byte description and comment "hi"
            ' give 1 + 3 + 12 + 1 + 2 + 1 = 20 bytes.
            ReDim CommentBuffer(3)
            If TagInfo.comment <> "" Then
                CommentBuffer(0) = 0
                Buffer = System.Text.Encoding.Default.GetBytes("JPN")
                Array.Copy(Buffer, 0, CommentBuffer, 1, Buffer.Length)
                Max = CommentBuffer.Length
                Buffer = System.Text.Encoding.Default.GetBytes("AudioEncoder")
                ReDim Preserve CommentBuffer(CommentBuffer.Length + Buffer.Length)
                Array.Copy(Buffer, 0, CommentBuffer, Max, Buffer.Length)

                Max = CommentBuffer.Length
                ' The ReDim above grew the buffer one byte past the description, and that last
                ' byte becomes the NUL separator; Max now points just past it.
                CommentBuffer(CommentBuffer.GetUpperBound(0)) = 0

                Buffer = System.Text.Encoding.Default.GetBytes(TagInfo.comment)
                ReDim Preserve Buffer(Buffer.Length)
                Buffer(Buffer.GetUpperBound(0)) = 0

                ' Buffer already ends in its own NUL, so length - 1 is the upper bound that fits
                ' it exactly after the separator.
                ReDim Preserve CommentBuffer(CommentBuffer.Length + Buffer.Length - 1)
                Array.Copy(Buffer, 0, CommentBuffer, Max, Buffer.Length)

                WriteFrame(Writer, "COMM", CommentBuffer)
            End If

            If TagInfo.genre <> "" Then WriteFrame(Writer, "TCON", CreateTextFrame(TagInfo.genre))
            If TagInfo.year <> "" Then WriteFrame(Writer, "TYER", CreateTextFrame(TagInfo.year))

            ' The frames come to TagSize bytes. The 256 to 260 zero bytes that follow make the
            ' total a multiple of 4, for example 1002 + 258 = 1260, and the zeros end the frame
            ' scan in ReadId3v2.
            TagSize = Writer.BaseStream.Length - 10
            ReDim Buffer(256 + (4 - TagSize Mod 4) - 1)
            Array.Clear(Buffer, 0, Buffer.Length)
            Writer.Write(Buffer)

            TagSize = Writer.BaseStream.Length - 10
            ' Offset 6 is the reserved size field, now given the sync-safe size of frames plus
            ' padding, header excluded.
            Writer.BaseStream.Seek(6, IO.SeekOrigin.Begin)
            Writer.Write(GetSyncSafeInt32(TagSize))

            Writer.BaseStream.Seek(0, IO.SeekOrigin.End)
            Reader.BaseStream.Seek(0, IO.SeekOrigin.Begin)

            Writed = 0
            ' Copies the source after the new tag one byte per call; Max holds the source length.
            Max = Reader.BaseStream.Length
            Do
                Writer.Write(Reader.ReadByte)
                Writed += 1
            Loop While Writed < Max

            ' Both streams are closed before the delete and move, which act on the files they hold
            ' open.
            Reader.Close()
            Writer.Close()
            FromInfo.Delete()
            ToInfo.MoveTo(FileName)

            Reader = Nothing
            Writer = Nothing
            GC.Collect()

            Return ""
        Catch ex As Exception
            Try
                Reader.Close()
            Catch
            End Try
            Try
                Writer.Close()
            Catch
            End Try
            ToInfo.Delete()
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Builds encoding byte 0, the text bytes and a NUL, so "Rock" gives 00 52 6F 63 6B 00, and an
    ''' empty string gives 00 00.
    ''' </summary>
    Private Function CreateTextFrame(ByVal StrData As String) As Byte()
        Dim tmp() As Byte = System.Text.Encoding.Default.GetBytes(StrData)
        Dim Result(tmp.GetUpperBound(0) + 2) As Byte

        Result(0) = 0
        Array.Copy(tmp, 0, Result, 1, tmp.Length)
        Result(Result.GetUpperBound(0)) = 0

        Return Result
    End Function

    ''' <summary>
    ''' Pads the frame data with zeros to a multiple of 4, so 6 bytes become 8, and the padding
    ''' counts in the written size. FrameData is ByRef, so a variable passed in is replaced by the
    ''' padded array.
    ''' </summary>
    Private Sub WriteFrame(ByRef Writer As System.IO.BinaryWriter, ByRef FrameName As String, ByRef FrameData() As Byte)
        If FrameData.Length Mod 4 <> 0 Then
            ReDim Preserve FrameData(FrameData.Length + (4 - FrameData.Length Mod 4) - 1)
            FrameData(FrameData.GetUpperBound(0)) = 0
        End If

        Writer.Write(System.Text.Encoding.ASCII.GetBytes(FrameName))
        ' The size goes out as four big-endian bytes, which ReadUnsyncInt32 reads. For example,
        ' 255 is written as 00 00 00 FF.
        Writer.Write(GetUnsyncInt32(FrameData.Length))

        Writer.Write(CByte(0))      'Frame Status Flag
        Writer.Write(CByte(0))      'Frame Format Flag

        Writer.Write(FrameData)
    End Sub

    ''' <summary>
    ''' Cuts the last 128 bytes only when CheckTag reports version 1. A file starting with "ID3" is
    ''' reported as version 2, so its end block is left alone here.
    ''' </summary>
    Public Sub DeleteId3v1Tag(ByRef FileName As String)
        Dim FromStream As IO.Stream
        Dim TagVer As TagVersion = CheckTag(FileName)
        If Not (TagVer = TagVersion.tagVer10 Or TagVer = TagVersion.tagVer11) Then Exit Sub
        Try
            FromStream = New System.IO.FileInfo(FileName).OpenWrite
            ' Any exception passes to the caller after the Finally closes the stream.
            FromStream.SetLength(FromStream.Length - 128)
        Finally
            FromStream.Close()
            FromStream = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Rewrites the file without its leading tag through the same temp-file swap as SaveId3v2.
    ''' </summary>
    Public Sub DeleteId3v2Tag(ByRef FileName As String)
        Dim FromInfo As System.IO.FileInfo
        Dim ToInfo As System.IO.FileInfo
        Dim ToName As String = FileName & ".id3v2.write.temp"
        Dim Writer As System.IO.BinaryWriter
        Dim Reader As System.IO.BinaryReader
        Dim Writed As Integer
        Dim Length As Integer
        Dim TagVer As TagVersion

        TagVer = CheckTag(FileName)
        If Not (TagVer = TagVersion.tagVer22 Or TagVer = TagVersion.tagVer23) Then Exit Sub

        Try
            FromInfo = New System.IO.FileInfo(FileName)
            ToInfo = New System.IO.FileInfo(ToName)

            Writer = New System.IO.BinaryWriter(New System.IO.FileInfo(ToName).OpenWrite)
            Reader = New System.IO.BinaryReader(New System.IO.FileInfo(FileName).OpenRead)

            Length = Reader.BaseStream.Length
            Writed = 0

            Reader.BaseStream.Seek(6, IO.SeekOrigin.Begin)
            ' The sync-safe size plus the 10-byte header is where the audio starts, for example
            ' 1000 + 10 = 1010, and it is also the start count for the copy loop.
            Writed = ReadSyncSafeInt32(Reader) + 10
            Reader.BaseStream.Position = Writed

            Do
                Writer.Write(Reader.ReadByte)
                Writed += 1
            Loop While Writed < Length

            Reader.Close()
            Writer.Close()
            FromInfo.Delete()
            ToInfo.MoveTo(FileName)
            Exit Sub
        Catch
            Reader.Close()
            Reader = Nothing
            Writer.Close()
            Writer = Nothing
            ToInfo.Delete()
        Finally
            Reader = Nothing
            Writer = Nothing
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Removes the version 2 tag first, because CheckTag reports version 1 only once the file no
    ''' longer starts with "ID3".
    ''' </summary>
    Public Sub DeleteAllTag(ByRef FileName As String)
        Dim TagVer As TagVersion = CheckTag(FileName)
        If TagVer = TagVersion.tagVer22 Or TagVer = TagVersion.tagVer23 Then
            DeleteId3v2Tag(FileName)
        End If
        ' The check is repeated because the file's start has changed and CheckTag can now look at
        ' the last 128 bytes.
        TagVer = CheckTag(FileName)
        If TagVer = TagVersion.tagVer10 Or TagVer = TagVersion.tagVer11 Then
            DeleteId3v1Tag(FileName)
        End If
    End Sub

    ''' <summary>
    ''' BitConverter gives the bytes low first on a little-endian machine, and reversing them gives
    ''' the big-endian order that ReadUnsyncInt32 reads; Result is a copy of that array.
    ''' </summary>
    Private Function GetUnsyncInt32(ByVal Value As Integer) As Byte()
        Dim Source() As Byte = System.BitConverter.GetBytes(Value)
        Array.Reverse(Source)

        Dim Result() As Byte
        Dim i As Integer

        ReDim Preserve Result(Source.GetUpperBound(0))

        For i = 0 To Source.GetUpperBound(0)

            Result(i) = Source(i)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Splits Value into four 7-bit digits from the most significant down. 1000 gives 0, 0, 7 and
    ''' 104, since 7 × 128 + 104 = 1000. Every digit is under 128 only while Value is below 2^28.
    ''' </summary>
    Public Function GetSyncSafeInt32(ByVal Value As Integer) As Integer
        Dim Result(3) As Byte
        Dim i As Integer

        Dim BaseMath As Integer = &H200000       '2MBを示す

        For i = 0 To 3
            Dim tmp As Integer
            tmp = Int(Value / BaseMath)
            Value = Value Mod BaseMath
            BaseMath = BaseMath / &H80
            Result(i) = tmp
        Next

        ' On a little-endian machine ToInt32 puts Result(0) in the low byte, and BinaryWriter
        ' writes the low byte first, so the file gets Result(0) to Result(3) in order, as
        ' ReadSyncSafeInt32 expects.
        Return System.BitConverter.ToInt32(Result, 0)
    End Function

    ''' <summary>
    ''' Undoes GetSyncSafeInt32 on a little-endian machine: the bytes come out Result(0) first and
    ''' each adds 7 bits, so GetSyncSafeInt32(1000) converts back to 1000.
    ''' </summary>
    Public Function SyncSafeToInt32(ByVal SyncSafeInt As Integer) As Integer
        Dim Result As Integer = 0
        Dim tmp() As Byte = System.BitConverter.GetBytes(SyncSafeInt)

        For i As Integer = 1 To 4
            Result = Result * &H80 + (tmp(i - 1) And &H7F)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Status bits 7 and 6 are stored inverted, so a clear bit gives True; every other flag is True
    ''' when its bit is set.
    ''' </summary>
    Private Function SetFrameFlag(ByVal FrameStatus As Byte, ByVal FrameFormat As Byte) As ID3v2FrameFlags
        Dim FrameFlag As ID3v2FrameFlags

        FrameFlag.fsTagCopy = Not CheckBit(FrameStatus, 7)
        FrameFlag.fsAudioCopy = Not CheckBit(FrameStatus, 6)
        FrameFlag.fsReadOnly = CheckBit(FrameStatus, 5)

        FrameFlag.ffGroupFrame = CheckBit(FrameFormat, 7)
        FrameFlag.ffCompressedFrame = CheckBit(FrameFormat, 4)
        FrameFlag.ffEncryptFrame = CheckBit(FrameFormat, 3)
        FrameFlag.ffUnSynchronizeFrame = CheckBit(FrameFormat, 2)

        Return FrameFlag
    End Function

    ''' <summary>
    ''' Takes 7 bits from each of four bytes, most significant first and high bit ignored, so 00 00
    ''' 07 68 gives 7 × 128 + 104 = 1000.
    ''' </summary>
    Private Function ReadSyncSafeInt32(ByRef Reader As System.IO.BinaryReader) As Integer
        Dim Data As Byte
        Dim Result As Integer = 0
        Dim i As Integer

        For i = 1 To 4
            Data = Reader.ReadByte
            Result = Result * &H80 + (Data And &H7F)
        Next

        Return Result
    End Function

    ''' <summary>
    ''' The version 2.2 frame size: three big-endian bytes, so 00 01 00 gives 256.
    ''' </summary>
    Private Function ReadUnsyncInt24(ByRef Reader As System.IO.BinaryReader) As Integer
        Dim Data As Byte
        Dim Result As Integer = 0
        Dim i As Integer

        For i = 1 To 3
            Data = Reader.ReadByte
            Result = Result * &H100 + Data
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Big-endian over four bytes, the version 2.3 frame size. 00 00 01 FF gives 511.
    ''' </summary>
    Private Function ReadUnsyncInt32(ByRef Reader As System.IO.BinaryReader) As Integer
        Dim Data As Byte
        Dim Result As Integer = 0
        Dim i As Integer

        For i = 1 To 4
            Data = Reader.ReadByte
            Result = Result * &H100 + Data
        Next

        Return Result
    End Function

    ''' <summary>
    ''' Bit 0 is the least significant, so bit 7 of &amp;HC0 masks 128 and gives True, while bit 5
    ''' masks 32 and gives False.
    ''' </summary>
    Private Function CheckBit(ByRef c As Byte, ByRef bit As Byte) As Boolean
        Dim Buffer As Byte
        Buffer = c And (2 ^ bit)
        If Buffer = 0 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' The list holds 148 names, at indices 0 to 147; 17, for example, is "Rock".
    ''' </summary>
    Public Function GenreNumToName(ByVal GenreNum As Byte) As String
        Dim i As Integer
        Dim GenreList() As String = _
                    {"Blues", "Classicrock", "Country", "Dance", "Disco", _
                    "Funk", "Grunge", "Hip-hop", "Jazz", "Metal", "Newage", _
                    "Oldies", "Other", "Pop", "R&b", "Rap", "Reggae", "Rock", "Techno", _
                    "Industrial", "Alternative", "Ska", "Deathmetal", "Pranks", "Soundtrack", _
                    "Euro-techno", "Ambient", "Trip-hop", "Vocal", "Jazz+funk", "Fusion", _
                    "Trance", "Classical", "Instrumental", "Acid", "House", "Game", _
                    "Soundclip", "Gospel", "Noise", "Alt.rock", "Bass", "Soul", "Punk", _
                    "Space", "Meditative", "Instrumentalpop", "Instrumentalrock", "Ethnic", _
                    "Gothic", "Darkwave", "Techno-industrial", "Electronic", "Pop-folk", _
                    "Eurodance", "Dream", "Southernrock", "Comedy", "Cult", "Gangsta", _
                    "Top40", "Christianrap", "Pop/funk", "Jungle", "Nativeamerican", "Cabaret", _
                    "Newwave", "Psychadelic", "Rave", "Showtunes", "Trailer", "Lo-fi", "Tribal", _
                    "Acidpunk", "Acidjazz", "Polka", "Retro", "Musical", "Rock&roll", "Hardrock", _
                    "Folk", "Folk/rock", "Nationalfolk", "Swing", "Fusion", "Bebob", "Latin", _
                    "Revival", "Celtic", "Bluegrass", "Avantgarde", "Gothicrock", "Progressiverock", _
                    "Psychedelicrock", "Symphonicrock", "Slowrock", "Bigrand", "Chorus", _
                    "Easylistening", "Acoustic", "Humour", "Speech", "Chanson", "Opera", _
                    "Chambermusic", "Sonata", "Symphony", "Bootybass", "Primus", "Porngroove", _
                    "Satire", "Slowjam", "Club", "Tango", "Samba", "Folklore", "Ballad", "Power ballad", _
                    "Rhytmic soul ", "Freestyle ", "Duet", "Punk rock", "Drum solo", "Acapella", "Euro-house", _
                    "Dance hall", "Goa", "Drum & bass", "Club-house", "Hardcore", "Terror", "Indie", _
                    "Britpop", "Negerpunk", "Polsk punk", "Beat", "Christian gangsta rap", "Heavy metal", _
                    "Black metal", "Crossover", "Contemporary christian", "Christian rock", "Merengue", _
                    "Salsa", "Trash metal", "Anime", "Jpop", "Synthpop"}

        ' Growing the list to 256 entries lets any Byte index it. Entries 148 to 247 are set to ""
        ' rather than left Nothing.
        ReDim Preserve GenreList(255)
        For i = 148 To 247
            GenreList(i) = ""
        Next

        GenreList(248) = "Heavy rock(J)"
        GenreList(249) = "Doom rock(J)"
        GenreList(250) = "J-pop(J)"
        GenreList(251) = "Seiyu(J)"
        GenreList(252) = "Tecno ambient(J)"
        GenreList(253) = "Moemoe(J)"
        GenreList(254) = "Tokusatsu"
        GenreList(255) = "Anime(J)"

        ' For example, 17 gives "Rock" and 200 gives an empty string.
        Return GenreList(GenreNum)
    End Function

End Class
