''' <summary>
''' Round-trips a Wave through FLAC level 8 and back, and expects every sample to match. Convert
''' runs AudioConverterCore on a fresh temp path with no extension and returns OutputFileName, which
''' carries the extension the converter chose.
''' </summary>
Public Class FlacConvertTests
    Private Shared Function Convert(ByVal src As String, ByVal quality As String) As String
        Dim conv As New AudioConverterCore
        AppSetup.Init()
        Assert.Equal(LangReaderRead("Msg.Comp"), conv.AudioConvert(src, TestWav.TempPath(""), quality, ""))
        Return conv.OutputFileName
    End Function

    <Fact>
    Public Sub WaveToFlacAndBackIsSampleForSample()
        ' Half a second of stereo with the channels apart, so mid-side and prediction have work.
        Dim samples As Short() = TestWav.Tone(22050, 2), rnd As New Random(1)
        For i As Integer = 1 To samples.Length - 1 Step 2
            ' Odd indexes hold the second channel; half the tone plus noise in [-2000, 2000) keeps
            ' the channels different and the value inside Short range.
            samples(i) = CShort(samples(i) \ 2 + rnd.Next(-2000, 2000))
        Next
        Dim flac As String = Convert(TestWav.Write(TestWav.TempPath(".wav"), samples, 44100, 2), "FLAC [Level 8]")
        Assert.EndsWith(".flac", flac)
        Assert.Equal("fLaC", System.Text.Encoding.ASCII.GetString(File.ReadAllBytes(flac), 0, 4))
        Dim data As Byte() = File.ReadAllBytes(Convert(flac, "Wave [16bit]"))
        ' A 44-byte Wave header plus 2 bytes per 16-bit sample.
        Assert.Equal(samples.Length * 2 + 44, data.Length)
        Dim back(samples.Length - 1) As Short
        Buffer.BlockCopy(data, 44, back, 0, samples.Length * 2)
        Assert.Equal(samples, back)
    End Sub
End Class
