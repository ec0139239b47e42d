''' <summary>
''' Checks Windows Media Audio: a 128 kbps CBR encode decodes back to a Wave with the source's rate,
''' channels and about one second of length. A lossless request must fail with an unknown-codec
''' message and write no file.
''' </summary>
Public Class WmaConvertTests
    <Fact>
    Public Sub WavToWmaAtCbrAndBack()
        AppSetup.Init()
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(44100, 2), 44100, 2)
        Dim wma As String = TestWav.TempPath(""), back As String = TestWav.TempPath("")
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(wav, wma, "WindowsMediaAudio V9 [CBR:128]"))
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(wma & ".wma", back, "Wave [16bit]"))
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf LangReaderRead
        Dim rate, ch, bits, block, para As Integer
        ' This Init overload takes one argument fewer than the one the other tests use.
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.Wave, back & ".wav", rate, ch, bits, block, para)))
        Assert.Equal(44100, rate) : Assert.Equal(2, ch)
        ' 44100 frames at 44.1 kHz is 1000 ms, and the range allows for codec padding.
        Assert.InRange(d.GetTimeLength(), 1000, 1100)
        d.Close()
        For Each f As String In {wav, wma & ".wma", back & ".wav"}
            File.Delete(f)
        Next
    End Sub

    <Fact>
    Public Sub LosslessIsAnsweredAsAnUnknownCodec()
        AppSetup.Init()
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(4410))
        Dim wma As String = TestWav.TempPath("")
        Dim msg As String = AppSetup.Convert(wav, wma, "WindowsMediaAudio V9 [Lossless]")
        ' The message joins the encoder-init error with the unknown-codec reason in parentheses.
        Assert.Equal(LangReaderRead("Err.InitWmaEncoder") & "(" & LangReaderRead("Err.UnknownCodec") & ")", msg)
        Assert.False(File.Exists(wma & ".wma"))
        File.Delete(wav)
    End Sub
End Class
