''' <summary>
''' Decodes a one-second stereo FLAC from TestFlac through AudioBlockDecoder, checking format,
''' length, progress, exact samples and seeking; Lang hands message ids back unchanged so a failed
''' Init can be compared with its id.
''' </summary>
Public Class FlacDecodeTests
    Private Shared Function Lang(ByVal Id As String) As String
        Return Id
    End Function

    <Fact>
    Public Sub DecodesAFlacFileWithItsLengthProgressAndSeek()
        Dim samples As Short() = TestWav.Tone(44100, 2)
        Dim path As String = TestFlac.Write(TestWav.TempPath(".flac"), samples, 2)
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf Lang
        Dim rate, ch, bits, block, para, max, pos As Integer
        Assert.Equal("", d.Init(ConverterModule.AudioFormatType.FLAC, path, rate, ch, bits, block, para, max))
        Assert.Equal(44100, rate) : Assert.Equal(2, ch) : Assert.Equal(16, bits)
        ' max counts sample frames here, 44100 for one second; GetTimeLength is in milliseconds.
        Assert.Equal(44100, max) : Assert.Equal(1000, d.GetTimeLength())
        Dim buf() As Short = Nothing, got As New List(Of Short)
        While d.DecodeBlock(buf, 16384, pos) = 0
            got.AddRange(buf)
        End While
        ' The position from the third DecodeBlock argument ends exactly at max.
        Assert.Equal(max, pos)
        Assert.Equal(samples, got.ToArray())
        ' 500 ms is sample frame 22050, so the rest starts at value 44100 of the stereo stream.
        d.Seek(500) : got.Clear()
        While d.DecodeBlock(buf, 16384) = 0
            got.AddRange(buf)
        End While
        d.Close()
        ' FLAC is lossless, so the tail after the seek must match exactly.
        Assert.Equal(samples.Skip(44100).ToArray(), got.ToArray())
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub AFileThatIsNoFlacFailsToOpen()
        Dim path As String = TestWav.Write(TestWav.TempPath(".flac"), TestWav.Tone(100))
        Dim rate, ch, bits, block, para, max As Integer
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf Lang
        ' A WAV under a .flac name fails at open, reported by its message id.
        Assert.Equal("Err.FailedOpenFile", d.Init(ConverterModule.AudioFormatType.FLAC, path, rate, ch, bits, block, para, max))
        File.Delete(path)
    End Sub
End Class
