Public Class FlacTagTests
    <Fact>
    Public Sub WritesReadsAndReplacesTags()
        Dim path As String = TestFlac.Write(TestWav.TempPath(".flac"), TestWav.Tone(4410))
        Dim t As New TagInfoManager.TagInfo
        ' "ALBUM=Album 1234" is 16 bytes: no padding after the array ends the field by chance.
        t.Title = "Tëst = Titel" : t.Artist = "Artist" : t.Album = "Album 1234" : t.Year = "2024"
        t.TrackNo = "3" : t.Genre = "Rock" : t.Comment = "Comment"
        Call New TagInfoManager(path).WriteTagInfo(t)
        Dim r As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal("Tëst - Titel", r.Title) : Assert.Equal("Artist", r.Artist) : Assert.Equal("Album 1234", r.Album)
        Assert.Equal("2024", r.Year) : Assert.Equal("3", r.TrackNo) : Assert.Equal("Rock", r.Genre) : Assert.Equal("Comment", r.Comment)
        ' Writing again replaces the whole block: fields left empty are gone.
        Dim t2 As New TagInfoManager.TagInfo
        t2.Title = "New"
        Call New TagInfoManager(path).WriteTagInfo(t2)
        r = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal("New", r.Title) : Assert.Equal("", r.Artist) : Assert.Equal("", r.Comment)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub AFileThatIsNoFlacGivesEmptyTags()
        Dim path As String = TestWav.Write(TestWav.TempPath(".flac"), TestWav.Tone(100))
        Dim r As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal("", r.Title) : Assert.Equal("", r.Album)
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub AFailedSaveRaises()
        Dim path As String = TestFlac.Write(TestWav.TempPath(".flac"), TestWav.Tone(4410))
        ' A folder where the library's temporary file would go makes a save that grows the tags fail.
        Directory.CreateDirectory(path & ".metadata_edit")
        Dim t As New TagInfoManager.TagInfo
        t.Title = "Title" : t.Comment = New String("c"c, 20000)
        Assert.Throws(Of IOException)(Sub() Call New TagInfoManager(path).WriteTagInfo(t))
        Directory.Delete(path & ".metadata_edit")
        File.Delete(path)
    End Sub
End Class
