''' <summary>
''' Checks the Ogg Vorbis path. A quality-5 encode must start with the OggS page marker and decode
''' back to the same length with little error. A 1 kbps CBR request must fail with the encoder-init
''' message and leave no output file.
''' </summary>
Public Class OggConvertTests
    <Fact>
    Public Sub ConvertsWaveToOggAtAQualityAndBack()
        AppSetup.Init()
        Dim samples As Short() = TestWav.Tone(44100, 2)
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), samples, 44100, 2)
        Dim ogg As String = TestWav.TempPath(""), back As String = TestWav.TempPath("")
        ' The quality label comes from the language file, so the format string matches what the
        ' settings dialog builds.
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(wav, ogg, "OggVorbis [" & LangReaderRead("AudioFormatSetting.OggQuality") & ":5]"))
        Assert.Equal("OggS", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(ogg & ".ogg"), 0, 4))
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(ogg & ".ogg", back, "Wave [16bit]"))
        Dim data As Byte() = File.ReadAllBytes(back & ".wav")
        ' The decoded Wave has the same 44-byte header plus 2 bytes per sample as the source.
        Assert.Equal(samples.Length * 2 + 44, data.Length)
        Dim err As Double = 0, sig As Double = 0
        For i As Integer = 0 To samples.Length - 1
            ' Sums the squared difference of each decoded sample from the source, and the squared
            ' source sample as the signal energy.
            err += (CDbl(BitConverter.ToInt16(data, 44 + i * 2)) - samples(i)) ^ 2 : sig += CDbl(samples(i)) ^ 2
        Next
        ' Error energy under 1% of the signal is a signal-to-noise ratio above 10·log10(100) = 20
        ' dB.
        Assert.True(err < sig * 0.01, "the round trip changed the audio")
        File.Delete(wav) : File.Delete(ogg & ".ogg") : File.Delete(back & ".wav")
    End Sub

    <Fact>
    Public Sub ReportsABitrateTheEncoderCannotTake()
        AppSetup.Init()
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(4410), 44100, 1)
        Dim ogg As String = TestWav.TempPath("")
        ' 1 kbps is below what the Vorbis encoder accepts, so setup fails before any output is
        ' written.
        Assert.Equal(LangReaderRead("Err.InitVorbisEncoder"), AppSetup.Convert(wav, ogg, "OggVorbis [CBR:1]"))
        Assert.False(File.Exists(ogg & ".ogg"))
        File.Delete(wav)
    End Sub
End Class
