''' <summary>Monkey'sAudio and TwinVQ jobs through AudioConverterCore, with their tags through TagInfoManager.</summary>
Public Class ApeTwinVQJobTests
    ' Names and tags end in Japanese: each native call must hand them over whole (LPStr).
    Private Shared Function Convert(ByVal inPath As String, ByVal quality As String, ByVal ext As String) As String
        Dim outPath As String = TestWav.TempPath("日本の曲")
        AppSetup.Init()
        ' AudioConvert returns the localized completion text on success, and it writes the output
        ' at outPath plus the format's own extension, which is why the caller passes that
        ' extension in to build the returned path.
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(inPath, outPath, quality))
        Return outPath & ext
    End Function

    ''' <summary>
    ''' Walks the RIFF chunks from offset 12, past the RIFF header and the WAVE form type, jumping 8
    ''' bytes of id and size plus each chunk's length until it finds the data chunk, then reads its
    ''' length / 2 samples of 16-bit PCM.
    ''' </summary>
    Private Shared Function Pcm(ByVal path As String) As Short()
        Dim b As Byte() = File.ReadAllBytes(path), i As Integer = 12
        While System.Text.Encoding.ASCII.GetString(b, i, 4) <> "data"
            i += 8 + BitConverter.ToInt32(b, i + 4)
        End While
        Dim s(BitConverter.ToInt32(b, i + 4) \ 2 - 1) As Short
        Buffer.BlockCopy(b, i + 8, s, 0, s.Length * 2)
        Return s
    End Function

    Private Shared Sub TagRoundTrip(ByVal path As String)
        Dim tag As New elveVan.TagInfoManager.TagInfo("タイトル", "Artist", "Album", "Comment", "2003", "7", "")
        Call New elveVan.TagInfoManager(path).WriteTagInfo(tag)
        ' A second TagInfoManager reads the file anew, so the comparison goes through what was
        ' written to disk and not through the writer's state.
        Dim got As elveVan.TagInfoManager.TagInfo = New elveVan.TagInfoManager(path).ReadTagInfo()
        Assert.Equal(tag.Title, got.Title) : Assert.Equal(tag.Artist, got.Artist) : Assert.Equal(tag.Album, got.Album)
        Assert.Equal(tag.Comment, got.Comment) : Assert.Equal(tag.Year, got.Year) : Assert.Equal(tag.TrackNo, got.TrackNo)
    End Sub

    <Fact>
    Public Sub MonkeysAudioKeepsTagsAndConvertsBackSampleForSample()
        Dim samples As Short() = TestWav.Tone(11025, 2)
        AppSetup.Init()
        Dim ape As String = Convert(TestWav.Write(TestWav.TempPath(".wav"), samples, 44100, 2), _
                                    "Monkey'sAudio [" & LangReaderRead("AudioFormatSetting.ApeLevel:4") & "]", ".ape")
        TagRoundTrip(ape)
        ' Exact equality, sample for sample, holds only because the round trip through .ape and
        ' back to 16-bit Wave loses nothing.
        Assert.Equal(samples, Pcm(Convert(ape, "Wave [16bit]", ".wav")))
    End Sub

    <Fact>
    Public Sub TwinVQKeepsTagsAndConvertsBackToTheInputsLength()
        Dim samples As Short() = TestWav.Tone(5000)
        Dim vqf As String = Convert(TestWav.Write(TestWav.TempPath(".wav"), samples, 22050), "TwinVQ [40kbps]", ".vqf")
        TagRoundTrip(vqf)
        Dim back As Short() = Pcm(Convert(vqf, "Wave [16bit]", ".wav"))
        ' The encoder takes whole chunks (256 frames at 22 kHz); the last is padded with silence.
        Assert.Equal(5120, back.Length)
        ' 5000 / 256 is about 19.53 chunks, which rounds up to 20 and gives 20 * 256 = 5120. The
        ' padding past the input is left out of this comparison.
        Assert.Equal(samples, back.Take(samples.Length).ToArray())
    End Sub

    <Fact>
    Public Sub TwinVQRefusesA48kHzInput()
        Dim outPath As String = TestWav.TempPath("")
        Dim result As String = AppSetup.Convert(TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(4800), 48000), outPath, "TwinVQ [48kbps]")
        Assert.Equal(LangReaderRead("Err.TvqNotSupportedRate"), result)
        ' A refused rate must leave no output file behind, not even a partial one.
        Assert.False(File.Exists(outPath & ".vqf"))
    End Sub
End Class
