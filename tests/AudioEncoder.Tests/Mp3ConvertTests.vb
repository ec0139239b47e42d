''' <summary>WAV to MP3 and back through AudioConverterCore; MP3 length and seeking through AudioBlockDecoder.</summary>
Public Class Mp3ConvertTests
    ''' <summary>
    ''' The output path has no extension; the converter adds its own, so the caller passes the
    ''' extension it expects back.
    ''' </summary>
    Private Shared Function Convert(ByVal src As String, ByVal quality As String, ByVal ext As String) As String
        AppSetup.Init()
        Dim outNoExt As String = TestWav.TempPath("")
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(src, outNoExt, quality))
        Return outNoExt & ext
    End Function

    <Theory>
    <InlineData("Mp3 (LAME) [VBR:96-256]", 1)>
    <InlineData("Mp3 (LAME) [ABR:96-128-192]", 2)>
    <InlineData("Mp3 (GOGO) []", 2)>
    Public Sub WaveToMp3AndBackKeepsRateChannelsAndLength(ByVal quality As String, ByVal channels As Integer)
        ' Tone(22050, channels) is half a second at 44.1 kHz, with the channel count taken from
        ' the theory data.
        Dim mp3 As String = Convert(TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(22050, channels), 44100, channels), quality, ".mp3")
        Dim wav As New BinaryReader(File.OpenRead(Convert(mp3, "Wave [16bit]", ".wav")))
        ' In the 44-byte Wave header, offset 22 holds the channel count, 24 the sample rate and 40
        ' the data size in bytes.
        wav.BaseStream.Seek(22, SeekOrigin.Begin)
        Assert.Equal(channels, wav.ReadInt16()) : Assert.Equal(44100, wav.ReadInt32())
        wav.BaseStream.Seek(40, SeekOrigin.Begin)
        ' CBR without a VBR header keeps the encoder's delay and padding: up to two frames more.
        Assert.InRange(wav.ReadInt32() \ (2 * channels), 22050, 22050 + 2304)
        wav.Close()
    End Sub

    <Fact>
    Public Sub Mp3SeeksAndReportsItsLength()
        Dim mp3 As String = Convert(TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(44100)), "Mp3 (LAME) [CBR:128]", ".mp3")
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf LangReaderRead
        Dim rate, ch, bits, block, para, max As Integer
        ' Init returns an empty string on success and fills the block size used by DecodeBlock
        ' below.
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.MpegAudio, mp3, rate, ch, bits, block, para, max)))
        ' 44100 mono samples at 44.1 kHz is 1000 ms, and the range allows for encoder padding.
        Assert.InRange(d.GetTimeLength(), 1000, 1060)
        d.Seek(500)
        Dim buf() As Short = Nothing, n As Integer
        ' DecodeBlock replaces buf on each call, so buf.Length is the number of samples decoded in
        ' that block.
        While d.DecodeBlock(buf, block) = 0
            n += buf.Length
        End While
        d.Close()
        ' After seeking to 500 ms of 1000, about half the 44100 samples, 22050, remain, plus up to
        ' two frames of padding.
        Assert.InRange(n, 22050, 22050 + 2304)
    End Sub

    <Fact>
    Public Sub NonMpegFileNamedMp3EndsInAnError()
        AppSetup.Init()
        ' A Wave written under an .mp3 name, so the MPEG reader must fail on it.
        Dim src As String = TestWav.Write(TestWav.TempPath(".mp3"), TestWav.Tone(4410))
        Assert.Equal(LangReaderRead("Err.GetMp3Info"), AppSetup.Convert(src, TestWav.TempPath(""), "Wave [16bit]"))
    End Sub
End Class
