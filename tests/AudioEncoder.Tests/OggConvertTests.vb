Public Class OggConvertTests
    Shared Sub New()
        ' The texts the conversion compares with (effect names, the quality label).
        Dim lang As String = TestWav.TempPath(".xml")
        File.WriteAllText(lang, "<root><lang><section name=""efct.Mixdown"" value=""Mixdown"" />" & _
            "<section name=""efct.Normalize"" value=""Normalize"" />" & _
            "<section name=""AudioFormatSetting.OggQuality"" value=""Quality"" /></lang></root>")
        LangReaderInit(lang)
        File.Delete(lang)
    End Sub

    Private Shared Function Convert(ByVal inPath As String, ByVal quality As String) As String
        Dim core As New AudioConverterCore
        core.AudioConvert(inPath, IO.Path.ChangeExtension(inPath, Nothing) & "-out", quality, "")
        Return core.OutputFileName
    End Function

    <Fact>
    Public Sub ConvertsWaveToOggAtAQualityAndBack()
        Dim samples As Short() = TestWav.Tone(44100, 2)
        Dim wav As String = TestWav.Write(TestWav.TempPath(".wav"), samples, 44100, 2)
        Dim ogg As String = Convert(wav, "OggVorbis [" & LangReaderRead("AudioFormatSetting.OggQuality") & ":5]")
        Assert.Equal(".ogg", IO.Path.GetExtension(ogg))
        Assert.Equal("OggS", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(ogg), 0, 4))
        Dim back As String = Convert(ogg, "Wave [16bit]")
        Dim data As Byte() = File.ReadAllBytes(back)
        Assert.Equal(samples.Length * 2 + 44, data.Length)
        Dim err As Double = 0, sig As Double = 0
        For i As Integer = 0 To samples.Length - 1
            err += (CDbl(BitConverter.ToInt16(data, 44 + i * 2)) - samples(i)) ^ 2 : sig += CDbl(samples(i)) ^ 2
        Next
        Assert.True(err < sig * 0.01, "the round trip changed the audio")
        File.Delete(wav) : File.Delete(ogg) : File.Delete(back)
    End Sub
End Class
