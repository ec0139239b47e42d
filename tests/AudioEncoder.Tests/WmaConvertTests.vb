Public Class WmaConvertTests
    Private Shared Sub LoadLang()
        Dim xml As String = TestWav.TempPath(".xml")
        File.WriteAllText(xml, "<lang name=""test""><section name=""Msg.Comp"" value=""Done"" />" &
            "<section name=""Err.InitWmaEncoder"" value=""WMA encoder failed"" />" &
            "<section name=""Err.UnknownCodec"" value=""unknown codec"" />" &
            "<section name=""AudioFormatSetting.WMALL"" value=""Lossless"" />" &
            "<section name=""efct.Mixdown"" value=""Mono"" /><section name=""efct.Normalize"" value=""Normalize"" /></lang>")
        PublicModule.LangReaderInit(xml)
        File.Delete(xml)
    End Sub

    <Fact>
    Public Sub WavToWmaAtCbrAndBack()
        LoadLang()
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(44100, 2), 44100, 2)
        Dim wma As String = TestWav.TempPath(""), back As String = TestWav.TempPath("")
        Assert.Equal("Done", New AudioConverterCore().AudioConvert(wav, wma, "WindowsMediaAudio V9 [CBR:128]", ""))
        Assert.Equal("Done", New AudioConverterCore().AudioConvert(wma & ".wma", back, "Wave [16bit]", ""))
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf PublicModule.LangReaderRead
        Dim rate, ch, bits, block, para As Integer
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.Wave, back & ".wav", rate, ch, bits, block, para)))
        Assert.Equal(44100, rate) : Assert.Equal(2, ch)
        Assert.InRange(d.GetTimeLength(), 1000, 1100)
        d.Close()
        For Each f As String In {wav, wma & ".wma", back & ".wav"}
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub LosslessIsAnsweredAsAnUnknownCodec()
        LoadLang()
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(4410))
        Dim wma As String = TestWav.TempPath("")
        Assert.Equal("WMA encoder failed(unknown codec)", New AudioConverterCore().AudioConvert(wav, wma, "WindowsMediaAudio V9 [Lossless]", ""))
        Assert.False(File.Exists(wma & ".wma"))
        File.Delete(wav)
    End Sub
End Class
