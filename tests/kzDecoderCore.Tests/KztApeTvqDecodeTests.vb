''' <summary>KzT, Monkey's Audio and TwinVQ through AudioBlockDecoder, as the players use it: length, seek, samples.</summary>
Public Class KztApeTvqDecodeTests
    ''' <summary>
    ''' The length is read before the seek; decoding then runs from seekMs to the end in blocks of
    ''' the size block holds after Init.
    ''' </summary>
    Private Shared Function Decode(ByVal format As ConverterModule.AudioFormatType, ByVal path As String, ByVal seekMs As Integer, ByRef lengthMs As Integer) As Short()
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = Function(id As String) id
        Dim rate, ch, bits, para, max As Integer, block As Integer = 8192
        Assert.Equal("", d.Init(format, path, rate, ch, bits, block, para, max) & "")
        Assert.Equal(44100, rate) : Assert.Equal(2, ch) : Assert.Equal(16, bits)
        lengthMs = d.GetTimeLength()
        d.Seek(seekMs)
        Dim buf() As Short = Nothing, got As New List(Of Short)
        While d.DecodeBlock(buf, block) = 0
            got.AddRange(buf)
        End While
        d.Close()
        Return got.ToArray()
    End Function

    <Fact>
    Public Sub KztPlaysFromTheStandInsContainer()
        Dim samples As Short() = TestWav.Tone(22050, 2), path As String = TestWav.TempPath(".kzt")
        Using w As New BinaryWriter(File.Create(path))
            ' A header line of ASCII text with rate and channel count, then the raw interleaved
            ' samples.
            w.Write(System.Text.Encoding.ASCII.GetBytes("KZTSTUB 44100 2" & vbLf))
            For Each v As Short In samples : w.Write(v) : Next
        End Using
        Dim length As Integer
        Dim got As Short() = Decode(ConverterModule.AudioFormatType.KzTLA, path, 250, length)
        ' 22050 frames at 44100 Hz last 500 ms; 250 ms skips 11025 frames, i.e. 22050 stereo
        ' values.
        Assert.Equal(500, length)
        Assert.Equal(samples.Skip(22050).ToArray(), got)
    End Sub

    <Fact>
    Public Sub MonkeysAudioAndTwinVQSeekAndReportTheirLength()
        Dim samples As Short() = TestWav.Tone(22050, 2), h As IntPtr, length As Integer
        Dim ape As String = TestWav.TempPath(".ape"), vqf As String = TestWav.TempPath(".vqf")
        kzAPE_InitComp(h, ape, 44100, 16, 2, 1073741824, 2000)
        ' The count is in bytes, two per Short.
        kzAPE_Compress(h, samples, samples.Length * 2)
        kzAPE_FreeComp(h)
        ' Here the seek is exact: the output starts at value 22050.
        Assert.Equal(samples.Skip(22050).ToArray(), Decode(ConverterModule.AudioFormatType.MonkeysAudio, ape, 250, length))
        Assert.Equal(500, length)
        Dim chunk As Integer = tvqEncoderInit(h, vqf, 2, 44, 96, 32)
        ' The loop stops before a partial last slice, so only whole chunks are encoded.
        For i As Integer = 0 To samples.Length - chunk Step chunk
            tvqEncoderEncode(h, samples.Skip(i).Take(chunk).ToArray())
        Next
        tvqEncoderClose(h)
        ' Values actually encoded: if chunk were 2048, 44100 values would give 21 chunks, 43008
        ' values.
        Dim whole As Integer = (samples.Length \ chunk) * chunk
        Dim got As Short() = Decode(ConverterModule.AudioFormatType.TwinVQ, vqf, 250, length)
        ' A seek lands on the start of the chunk holding 250 ms.
        Assert.InRange(got.Length, whole - 22050, whole - 22050 + chunk - 1)
        Assert.Equal(samples.Take(whole).Skip(whole - got.Length).ToArray(), got)
        ' Length in ms from whole frames, integer division rounding down.
        Assert.Equal((whole \ 2) * 1000 \ 44100, length)
    End Sub

    <Fact>
    Public Sub MonkeysAudio24BitDecodesAndPlaysAgainAfterASeekFromTheEnd()
        Dim samples As Short() = TestWav.Tone(4410, 2), h As IntPtr, ape As String = TestWav.TempPath(".ape")
        ' Little-endian 24-bit: a low byte of &H5A under each 16-bit sample.
        Dim pcm(samples.Length * 3 - 1) As Byte, packed(samples.Length * 3 \ 2 - 1) As Short
        For i As Integer = 0 To samples.Length - 1
            ' The final assertion relies on the 16-bit decode dropping this low byte to give back
            ' the source sample.
            pcm(i * 3) = &H5A : pcm(i * 3 + 1) = CByte(samples(i) And &HFF) : pcm(i * 3 + 2) = CByte((samples(i) >> 8) And &HFF)
        Next
        ' packed only carries the bytes in the Short() the encoder takes; its length is half the
        ' byte count.
        Buffer.BlockCopy(pcm, 0, packed, 0, pcm.Length)
        kzAPE_InitComp(h, ape, 44100, 24, 2, 1073741824, 2000)
        kzAPE_Compress(h, packed, pcm.Length)
        kzAPE_FreeComp(h)
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = Function(id As String) id
        Dim rate, ch, bits, para, max As Integer, block As Integer = 8192
        Assert.Equal("", d.Init(ConverterModule.AudioFormatType.MonkeysAudio, ape, rate, ch, bits, block, para, max) & "")
        Assert.Equal(24, bits)
        Dim buf() As Short = Nothing, got As New List(Of Short)
        ' After the first pass reaches the end, the seek must restart decoding, so the second pass
        ' yields the source again from value 4410.
        For pass As Integer = 1 To 2
            While d.DecodeBlock(buf, block) = 0
                got.AddRange(buf)
            End While
            ' Back to 50 ms (2205 frames) after the end was reached.
            d.Seek(50)
        Next
        d.Close()
        Assert.Equal(samples.Concat(samples.Skip(4410)).ToArray(), got.ToArray())
    End Sub
End Class
