Public Class WaveConvertTests
    <Fact>
    Public Sub WaveTo8BitWaveKeepsRateAndLength()
        AppSetup.Init()
        Dim src As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(22050, 2), 44100, 2)
        Dim outNoExt As String = TestWav.TempPath("")
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(src, outNoExt, "Wave [8bit]"))
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf LangReaderRead
        Dim rate, ch, bits, block, para, max As Integer
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.Wave, outNoExt & ".wav", rate, ch, bits, block, para, max)))
        Assert.Equal(44100, rate) : Assert.Equal(2, ch) : Assert.Equal(8, bits)
        Assert.Equal(500, d.GetTimeLength())
        d.Close()
    End Sub
End Class
