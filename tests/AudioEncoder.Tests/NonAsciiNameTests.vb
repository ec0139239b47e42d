''' <summary>A Japanese file name and tag through the Ogg Vorbis job: under Mono, a Declare's plain
''' ByVal String is copied back after the call and cut mid-character (a path ending in 日本の曲.ogg
''' reads back 2 bytes into 曲), so the paths and tag go over as LPStr.</summary>
Public Class NonAsciiNameTests
    <Fact>
    Public Sub JapaneseNamedOggKeepsItsTagAndConvertsBack()
        AppSetup.Init()
        Dim samples As Short() = TestWav.Tone(4410, 2)
        Dim ogg As String = TestWav.TempPath("日本の曲"), back As String = TestWav.TempPath("日本の曲")
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(TestWav.Write(TestWav.TempPath("日本の曲.wav"), samples, 44100, 2), ogg, "OggVorbis [CBR:128]"))
        Dim tag As New elveVan.TagInfoManager.TagInfo("タイトル", "アーティスト", "Album", "", "", "", "")
        Call New elveVan.TagInfoManager(ogg & ".ogg").WriteTagInfo(tag)
        Dim got As elveVan.TagInfoManager.TagInfo = New elveVan.TagInfoManager(ogg & ".ogg").ReadTagInfo()
        Assert.Equal(tag.Title, got.Title) : Assert.Equal(tag.Artist, got.Artist)
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(ogg & ".ogg", back, "Wave [16bit]"))
        Assert.Equal(samples.Length * 2 + 44, New FileInfo(back & ".wav").Length)
    End Sub
End Class
