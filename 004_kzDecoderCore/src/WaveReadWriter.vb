' Reads and writes PCM WAVE files through one FileStream field, which only one of the read path or
' the write path owns at a time. For reading, ReadOpen opens the file and FindDataChunkPos scans
' the RIFF chunks for the format fields and the start of the sample data. ReadData then returns 8-
' or 16-bit samples as Int16 arrays, while GetTimeLength and SetTimePosition convert between
' milliseconds and payload byte offsets. For writing, WriteOpen reserves 44 bytes, WriteSamples
' appends samples, and WriterClose goes back to fill in the header from the final stream length.
' Open failures come back as message text from LangReaderRead, and Nothing means success.
Imports System.IO
Imports System.Text
Public Class WaveReadWriter
    ''' <summary>
    ''' Shared by both paths, so ReadOpen or WriteOpen must run before any other method touches it.
    ''' </summary>
    Dim FStream As System.IO.FileStream
    ''' <summary>
    ''' FileStartPos is the byte offset of the first sample, FilePos is the offset inside the sample
    ''' payload, and FileLength is the payload size from the data chunk header.
    ''' </summary>
    Public FileStartPos As Integer
    Public FilePos As Integer
    Public FileLength As Integer
    Public mBitDepth As Integer
    Public mSamplingRate As Integer
    Public mChannels As Integer
    ''' <summary>
    ''' Turns message keys into the returned error text, so it must be assigned before any open can
    ''' fail.
    ''' </summary>
    Public LangReaderRead As ConverterModule.LangReaderReadDelegate
    Public Function ReadOpen(ByVal FilePath As String, ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef BitDepth As Integer) As String
        Try
            FStream = New System.IO.FileStream(FilePath, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)
        Catch
            Return LangReaderRead("Err.FailedOpenFile")
        End Try
        Try
            ' Unlock throws when no lock exists, and that case is swallowed.
            FStream.Unlock(0, FStream.Length)
        Catch
        End Try
        FilePos = 0
        FileLength = 0
        FileStartPos = FindDataChunkPos(FileLength, SamplingRate, Channels, BitDepth)
        Me.mBitDepth = BitDepth
        Me.mSamplingRate = SamplingRate
        Me.mChannels = Channels
        ' FindDataChunkPos gives -1 when the scan limits are hit or the stream ends, and 0 when an
        ' exception aborted the scan, so both cases are rejected here.
        If Me.FileStartPos <= 0 Then
            Return LangReaderRead("Err.NotPcmWave")
        End If
        If BitDepth <> 16 And BitDepth <> 8 Then Return LangReaderRead("Err.NotSupportedBitDepth")
    End Function
    Public Function FindDataChunkPos(ByRef ChunkSize As Integer, ByRef SamplingRate As Integer, ByRef Channels As Integer, ByRef BitDepth As Integer) As Integer
        Dim ChunkID As Byte()
        Dim DataChunkPos As Integer
        Dim Size As Integer
        FStream.Position = 0

        Try
            ' Slides a 4-byte window one byte at a time (read 4, step back 3) to find "WAVE", for
            ' example reading bytes 8 to 11 and leaving the position at 12.
            Do
                ChunkID = New Byte(3) {}
                If FStream.Read(ChunkID, 0, 4) < 4 Then Return -1
                If System.Text.Encoding.ASCII.GetString(ChunkID) = "WAVE" Then Exit Do
                FStream.Seek(-3, SeekOrigin.Current)
                If FStream.Position > 5000 Then
                    Return -1
                End If
            Loop

            ' Walks chunks as a 4-byte ID plus a 4-byte little-endian size, reading only "fmt "
            ' and stopping at "data".
            Do
                ChunkID = New Byte(3) {}
                If FStream.Read(ChunkID, 0, 4) < 4 Then Return -1
                Size = StreamReadInt32(FStream)
                If System.Text.Encoding.ASCII.GetString(ChunkID) = "data" Then
                    ' After the size field, the position is the first sample byte.
                    DataChunkPos = FStream.Position
                    Exit Do
                ElseIf System.Text.Encoding.ASCII.GetString(ChunkID) = "fmt " Then
                    ' Skips the 2-byte format tag, which is never checked, then reads channels and
                    ' rate, skips the byte rate and block align, and reads bits per sample; these
                    ' 16 bytes are consumed, so an 18-byte fmt chunk skips 2 more.
                    FStream.Seek(2, SeekOrigin.Current)
                    Channels = StreamReadInt16(FStream)
                    SamplingRate = StreamReadInt32(FStream)
                    FStream.Seek(4, SeekOrigin.Current)
                    FStream.Seek(2, SeekOrigin.Current)
                    BitDepth = StreamReadInt16(FStream)
                    FStream.Seek(Size - 16, SeekOrigin.Current)
                Else
                    FStream.Seek(Size, SeekOrigin.Current)
                End If
                If FStream.Position > 8000 Then
                    Return -1
                End If
            Loop
        Catch
            Return 0
        End Try

        ' On exit Size holds the data chunk's size, which becomes FileLength.
        ChunkSize = Size
        Return DataChunkPos

    End Function
    Private Function StreamReadInt16(ByRef Fstream As System.IO.FileStream) As Int16
        Dim Temp(1) As Byte
        Fstream.Read(Temp, 0, 2)
        Return BitConverter.ToInt16(Temp, 0)
    End Function
    Private Function StreamReadInt32(ByRef Fstream As System.IO.FileStream) As Int32
        Dim Temp(3) As Byte
        Fstream.Read(Temp, 0, 4)
        Return BitConverter.ToInt32(Temp, 0)
    End Function

    ''' <summary>
    ''' ArrayLength counts interleaved samples, not frames, and Nothing is returned only when the
    ''' position sits exactly at the payload end.
    ''' </summary>
    Public Function ReadData(ByVal ArrayLength As Integer) As Int16()
        If FStream.Position = FileStartPos + FileLength Then Return Nothing
        ' Clamps to the bytes left, for example 16-bit with FileLength 1000 and 900 bytes consumed
        ' turns a request for 100 into 100/2 = 50.
        If FileLength < (FStream.Position - FileStartPos) + (ArrayLength * (Me.mBitDepth / 8)) Then
            ArrayLength = (FileLength - (FStream.Position - FileStartPos)) / (mBitDepth / 8)
        End If
        Dim ByteBuffer(ArrayLength * (Me.mBitDepth / 8) - 1) As Byte
        FStream.Read(ByteBuffer, 0, ByteBuffer.Length)
        FilePos = FStream.Position - FileStartPos
        Dim ConvertedArray(ArrayLength - 1) As Int16
        Dim c As Integer

        If Me.mBitDepth = 16 Then
            For c = 0 To ArrayLength - 1
                ConvertedArray(c) = BitConverter.ToInt16(ByteBuffer, c * 2)
            Next
        ElseIf mBitDepth = 8 Then
            For c = 0 To ArrayLength - 1
                ' 8-bit WAVE is unsigned around 128, so 0 maps to -32768, 128 to 0 and 255 to
                ' 32512.
                ConvertedArray(c) = (ByteBuffer(c) - 128) * 256
            Next
        End If
        Return ConvertedArray
    End Function
    Public Function GetTimeLength() As Integer
        Dim Seconds As Single
        ' Payload bytes divided by bytes per second, for example 1764000 / (44100*2*2) = 10 s,
        ' which returns 10000.
        Seconds = CSng(Me.FileLength / (Me.mSamplingRate * mChannels * (mBitDepth \ 8)))
        Return (Seconds * 1000)
    End Function
    Public Sub SetTimePosition(ByVal NewPos As Integer)
        Console.WriteLine(NewPos)
        Dim FilePosTemp As Integer
        ' The Double product is rounded on assignment, for example 11025 Hz stereo 16-bit at 7 ms
        ' gives 44100*0.007 = 308.7, stored as 309.
        FilePosTemp = Me.mSamplingRate * Me.mChannels * (Me.mBitDepth \ 8) * (NewPos / 1000)
        ' Snaps down to a whole frame so reads start on the first channel's sample, for example
        ' 309 - (309 Mod 4) = 308.
        FilePosTemp = FilePosTemp - (FilePosTemp Mod ((Me.mBitDepth \ 8) * Me.mChannels))
        FilePos = FilePosTemp
        FStream.Seek(FilePos + FileStartPos, IO.SeekOrigin.Begin)
    End Sub
    Public Sub ReadClose()
        ' Length throws only once the stream is disposed, which ends the retry loop.
        Do
            Try
                FStream.Close()
            Catch
            End Try
            Try
                Dim Dummy As Integer = FStream.Length
            Catch
                Exit Do
            End Try
        Loop
        Me.FStream = Nothing
        System.GC.Collect()
    End Sub
    Public Function WriteOpen(ByVal FilePath As String, ByVal SamplingRate As Integer, ByVal BitDepth As Integer, ByVal Channels As Integer) As String
        Try
            FStream = New System.IO.FileStream(FilePath, FileMode.Create, FileAccess.ReadWrite)
            ' The first 44 bytes stay empty for WriteHeader, so samples start at offset 44.
            FStream.Seek(44, SeekOrigin.Begin)
        Catch
            Return LangReaderRead("Err.FailedOpenFile")
        End Try
        Me.mBitDepth = BitDepth
        Me.mSamplingRate = SamplingRate
        Me.mChannels = Channels
    End Function
    ''' <summary>
    ''' Header letters go out as single bytes.
    ''' </summary>
    Public Sub StreamWrite(ByRef FStream As System.IO.FileStream, ByVal Value As Char)
        FStream.WriteByte(Convert.ToByte(Value))
    End Sub
    Public Sub StreamWrite(ByRef FStream As System.IO.FileStream, ByVal Value As Byte)
        FStream.WriteByte(Value)
    End Sub
    Public Sub StreamWrite(ByRef FStream As System.IO.FileStream, ByVal Value As Short)
        FStream.Write(BitConverter.GetBytes(Value), 0, 2)
    End Sub
    Public Sub StreamWrite(ByRef FStream As System.IO.FileStream, ByVal Value As Integer)
        FStream.Write(BitConverter.GetBytes(Value), 0, 4)
    End Sub
    Private Sub WriteHeader(ByVal Samplingrate As Integer, ByVal Channels As Integer, ByVal BitDepth As Integer)
        ' Taken before seeking, so it includes the 44 header bytes, for example 1000 16-bit
        ' samples give 2044, a RIFF size of 2036 and a data size of 2000.
        Dim FileSize As Integer = Me.FStream.Length

        FStream.Seek(0, SeekOrigin.Begin)
        StreamWrite(FStream, "R"c)
        StreamWrite(FStream, "I"c)
        StreamWrite(FStream, "F"c)
        StreamWrite(FStream, "F"c)

        ' An Integer expression selects the 4-byte overload, while CShort below forces 2 bytes.
        StreamWrite(FStream, FileSize - 8)

        StreamWrite(FStream, "W"c)
        StreamWrite(FStream, "A"c)
        StreamWrite(FStream, "V"c)
        StreamWrite(FStream, "E"c)

        StreamWrite(FStream, "f"c)
        StreamWrite(FStream, "m"c)
        StreamWrite(FStream, "t"c)
        StreamWrite(FStream, " "c)

        ' The literal 16 (fmt size) writes 4 bytes, and format tag 1 means PCM.
        StreamWrite(FStream, 16)
        StreamWrite(FStream, CShort(1))
        StreamWrite(FStream, CShort(Channels))
        StreamWrite(FStream, Samplingrate)
        ' Byte rate, for example 44100*2*2 = 176400, followed by block align 4.
        StreamWrite(FStream, Samplingrate * Channels * (BitDepth \ 8))

        StreamWrite(FStream, CShort(Channels * (BitDepth \ 8)))
        StreamWrite(FStream, CShort(BitDepth))

        StreamWrite(FStream, "d"c)
        StreamWrite(FStream, "a"c)
        StreamWrite(FStream, "t"c)
        StreamWrite(FStream, "a"c)

        StreamWrite(FStream, FileSize - 44)

    End Sub
    ''' <summary>
    ''' Other bit depths write nothing; for 8-bit, \ truncates toward zero, so -32768 becomes 0, -1
    ''' becomes 128 and 32767 becomes 255.
    ''' </summary>
    Public Sub WriteSamples(ByRef Buffer() As Int16)
        If mBitDepth = 16 Then
            For Each SampleVal In Buffer
                StreamWrite(FStream, SampleVal)
            Next
        ElseIf mBitDepth = 8 Then
            For Each SampleVal In Buffer
                StreamWrite(FStream, CByte(SampleVal \ 256 + 128))
            Next
        Else
            Exit Sub
        End If
    End Sub
    Public Sub WriterClose()
        Dim ReturnException As Exception = Nothing
        ' The header error is held so the stream is still flushed and closed before it is
        ' rethrown.
        Try
            WriteHeader(mSamplingRate, mChannels, mBitDepth)
        Catch Exception As Exception
            ReturnException = Exception
        Finally
            Try
                FStream.Flush()
            Catch

            End Try
            Do
                Try
                    FStream.Close()
                Catch
                End Try
                Try
                    Dim Dummy As Integer = FStream.Length
                Catch
                    Exit Do
                End Try
            Loop
            Me.FStream = Nothing
            If Not ReturnException Is Nothing Then
                Throw ReturnException
            End If
        End Try

        ' Reached only when WriteHeader succeeded.
        System.GC.Collect()
    End Sub
End Class
