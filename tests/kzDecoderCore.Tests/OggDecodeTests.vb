''' <summary>
''' Decodes a one-second stereo Ogg Vorbis file from TestOgg through AudioBlockDecoder, checking
''' format, length, progress and seeking. Vorbis is lossy, so samples are compared by error energy,
''' and a WAV under a .ogg name must fail with the Vorbis init message id.
''' </summary>
Public Class OggDecodeTests
    Private Shared Function Lang(ByVal Id As String) As String
        Return Id
    End Function

    <Fact>
    Public Sub DecodesAnOggFileWithItsLengthAndSeeks()
        Dim samples As Short() = TestWav.Tone(44100, 2)
        Dim path As String = TestOgg.Write(TestWav.TempPath(".ogg"), samples, 2)
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf Lang
        Dim rate, ch, bits, block, para, max, pos As Integer
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.OggVorbis, path, rate, ch, bits, block, para, max)))
        Assert.Equal(44100, rate) : Assert.Equal(2, ch) : Assert.Equal(16, bits)
        ' max counts 4 per stereo 16-bit frame here, 176400 for one second, and the progress
        ' reaches it at the end.
        Assert.Equal(44100 * 4, max) : Assert.Equal(1000, d.GetTimeLength())
        Dim buf() As Short, got As New List(Of Short)
        While d.DecodeBlock(buf, 4096, pos) = 0
            got.AddRange(buf)
        End While
        Assert.Equal(samples.Length, got.Count) : Assert.Equal(max, pos)
        Dim err As Double = 0, sig As Double = 0
        For i As Integer = 0 To samples.Length - 1
            err += (CDbl(got(i)) - samples(i)) ^ 2 : sig += CDbl(samples(i)) ^ 2
        Next
        ' Squared error under 1% of signal energy is a signal-to-error ratio above 20 dB.
        Assert.True(err < sig * 0.01, "decoded audio differs from the source")
        d.Seek(500)
        got.Clear()
        While d.DecodeBlock(buf, 4096) = 0
            got.AddRange(buf)
        End While
        d.Close()
        ' From 500 ms of one second exactly half the values remain.
        Assert.Equal(samples.Length \ 2, got.Count)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub ReportsAFileThatIsNotOgg()
        Dim path As String = TestWav.Write(TestWav.TempPath(".ogg"), TestWav.Tone(100))
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf Lang
        Dim rate, ch, bits, block, para, max As Integer
        Assert.Equal("Err.InitVorbisDecoder", d.Init(ConverterModule.AudioFormatType.OggVorbis, path, rate, ch, bits, block, para, max))
        File.Delete(path)
    End Sub
End Class
