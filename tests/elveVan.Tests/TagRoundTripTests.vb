Public Class TagRoundTripTests
    Private Shared Function Sample() As TagInfoManager.TagInfo
        Return New TagInfoManager.TagInfo("A Title", "An Artist", "An Album", "A comment", "2003", "7", "Rock")
    End Function

    Private Shared Sub AssertSame(ByVal want As TagInfoManager.TagInfo, ByVal got As TagInfoManager.TagInfo)
        Assert.Equal(want.Title, got.Title) : Assert.Equal(want.Artist, got.Artist)
        Assert.Equal(want.Album, got.Album) : Assert.Equal(want.Comment, got.Comment)
        Assert.Equal(want.Year, got.Year) : Assert.Equal(want.Genre, got.Genre)
    End Sub

    <Fact>
    Public Sub Id3TagOnAnMp3ReadsBackTheSame()
        Dim path As String = TestWav.TempPath(".mp3")
        File.WriteAllBytes(path, New Byte(4095) {})
        Dim t As TagInfoManager.TagInfo = Sample()
        Call New TagInfoManager(path).WriteTagInfo(t)
        Dim got As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        AssertSame(t, got)
        Assert.Equal("7", got.TrackNo)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub ListChunkOnAWaveReadsBackTheSameAndKeepsTheSamples()
        Dim samples As Short() = TestWav.Tone(4410)
        Dim path As String = TestWav.Write(TestWav.TempPath(".wav"), samples)
        Dim t As TagInfoManager.TagInfo = Sample()
        Call New TagInfoManager(path).WriteTagInfo(t)
        AssertSame(t, New TagInfoManager(path).ReadTagInfo())
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = Function(id As String) id
        Dim rate, ch, bits, block, para, max As Integer
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.Wave, path, rate, ch, bits, block, para, max)))
        Dim buf(samples.Length - 1) As Short
        d.DecodeBlock(buf, buf.Length)
        d.Close()
        Assert.Equal(samples, buf)
        File.Delete(path)
    End Sub
End Class
