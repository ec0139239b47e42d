''' <summary>
''' Round-trips a mono 16-bit tone through a temporary WAV and AudioBlockDecoder, checking format,
''' length, samples and that Close released the file.
''' </summary>
Public Class WaveDecodeTests
    ''' <summary>
    ''' Identity lookup, so decoder messages come back as their ids.
    ''' </summary>
    Private Shared Function Lang(ByVal Id As String) As String
        Return Id
    End Function

    <Fact>
    Public Sub DecodesAWaveFileWithItsLengthAndSamples()
        Dim samples As Short() = TestWav.Tone(44100)
        Dim path As String = TestWav.Write(TestWav.TempPath(".wav"), samples)
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf Lang
        Dim rate, ch, bits, block, para, max As Integer
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.Wave, path, rate, ch, bits, block, para, max)))
        Assert.Equal(44100, rate) : Assert.Equal(1, ch) : Assert.Equal(16, bits)
        Assert.Equal(1000, d.GetTimeLength())
        Dim buf(4095) As Short, got As New List(Of Short)
        ' Whole buffers are appended, so the list can run past the source.
        While d.DecodeBlock(buf, buf.Length) = 0
            got.AddRange(buf)
        End While
        d.Close()
        ' Hence only the first samples.Length values are compared.
        Assert.Equal(samples, got.GetRange(0, samples.Length).ToArray())
        ' Close let the file go: nothing else holds it open.
        File.Open(path, FileMode.Open, FileAccess.ReadWrite, FileShare.None).Close()
        File.Delete(path)
    End Sub
End Class
