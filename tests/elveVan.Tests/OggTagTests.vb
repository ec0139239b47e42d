''' <summary>
''' Checks Vorbis comment writes through TagInfoManager on files made by TestOgg. Decode runs
''' AudioBlockDecoder with Lang, which hands message ids back unchanged, taking 4096-value blocks
''' until DecodeBlock returns non-zero. Reads always use a fresh TagInfoManager, so what is checked
''' comes from the file, not from the writing instance.
''' </summary>
Public Class OggTagTests
    Private Shared Function Lang(ByVal Id As String) As String
        Return Id
    End Function

    Private Shared Function Decode(ByVal path As String) As Short()
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf Lang
        Dim rate, ch, bits, block, para As Integer, buf() As Short, got As New List(Of Short)
        d.Init(ConverterModule.AudioFormatType.OggVorbis, path, rate, ch, bits, block, para)
        While d.DecodeBlock(buf, 4096) = 0
            got.AddRange(buf)
        End While
        d.Close()
        Return got.ToArray()
    End Function

    <Fact>
    Public Sub WritesReadsAndReplacesVorbisComments()
        Dim path As String = TestOgg.Write(TestWav.TempPath(".ogg"), TestWav.Tone(22050))
        Dim audio As Short() = Decode(path)
        Dim tim As New TagInfoManager(path)
        ' The comment "a=b" reads back as "a-b", so an equals sign in a value does not survive,
        ' while non-ASCII title characters do.
        tim.WriteTagInfo(New TagInfoManager.TagInfo("Títle ♪", "Artist", "Album", "a=b", "2024", "7", "Pop"))
        Dim t As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal({"Títle ♪", "Artist", "Album", "a-b", "2024", "7", "Pop"}, {t.Title, t.Artist, t.Album, t.Comment, t.Year, t.TrackNo, t.Genre})
        ' The same instance writes again with only a title; the other fields come back empty, so a
        ' write replaces the whole comment set.
        tim.WriteTagInfo(New TagInfoManager.TagInfo("Other", "", "", "", "", "", ""))
        t = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal({"Other", "", ""}, {t.Title, t.Artist, t.Genre})
        ' Audio decoded before the writes must match sample for sample.
        Assert.Equal(audio, Decode(path))
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub ReadsNoTagsFromAFileThatIsNotOgg()
        Dim path As String = TestWav.Write(TestWav.TempPath(".ogg"), TestWav.Tone(100))
        Dim t As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal({"", ""}, {t.Title, t.Artist})
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub AFailedSaveKeepsTheFile()
        Dim path As String = TestOgg.Write(TestWav.TempPath(".ogg"), TestWav.Tone(22050))
        Dim size As Long = New FileInfo(path).Length
        ' A folder where the temporary file would go makes the save fail.
        Directory.CreateDirectory(path & ".tagwrite.temp")
        ' The exception reaches the caller and the file keeps its length.
        Assert.Throws(Of IOException)(Sub() Call New TagInfoManager(path).WriteTagInfo(New TagInfoManager.TagInfo("T", "", "", "", "", "", "")))
        Assert.Equal(size, New FileInfo(path).Length)
        Directory.Delete(path & ".tagwrite.temp")
        File.Delete(path)
    End Sub
End Class
