''' <summary>APEv2 tags (at the end of any file) and TwinVQ's tag chunks, rewritten through TagInfoManager.</summary>
Public Class ApeTwinVQTagTests
    ''' <summary>
    ''' All fields but the title stay fixed, and the comment is empty.
    ''' </summary>
    Private Shared Function Tag(ByVal title As String) As TagInfoManager.TagInfo
        Return New TagInfoManager.TagInfo(title, "Artist", "Album", "", "2003", "7", "Rock")
    End Function

    ''' <summary>
    ''' A long title then a short one makes the second write shrink the tag, so leftovers of the
    ''' first or a second tag beside it would show in the read.
    ''' </summary>
    Private Shared Sub WriteTwiceAndRead(ByVal path As String)
        Call New TagInfoManager(path).WriteTagInfo(Tag("A much longer first title"))
        Call New TagInfoManager(path).WriteTagInfo(Tag("Short"))
        Dim got As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal("Short", got.Title) : Assert.Equal("Artist", got.Artist) : Assert.Equal("Album", got.Album)
        Assert.Equal("", got.Comment) : Assert.Equal("2003", got.Year) : Assert.Equal("7", got.TrackNo)
    End Sub

    <Fact>
    Public Sub ApeTagIsReplacedBeforeAnId3v1TagAndLeavesTheRestAlone()
        ' A 1000-byte body with a marker first byte, then a 128-byte block opening with the ID3v1
        ' TAG signature.
        Dim body(999) As Byte, id3v1(127) As Byte, path As String = TestWav.TempPath(".ape")
        body(0) = 42 : id3v1(0) = AscW("T"c) : id3v1(1) = AscW("A"c) : id3v1(2) = AscW("G"c)
        File.WriteAllBytes(path, body.Concat(id3v1).ToArray())
        WriteTwiceAndRead(path)
        Assert.Equal("Rock", New TagInfoManager(path).ReadTagInfo().Genre)
        ' Expected: body unchanged, APE tag from offset 1000 opening with APETAGEX, ID3v1 block
        ' still the last 128 bytes.
        Dim b As Byte() = File.ReadAllBytes(path)
        Assert.Equal(body, b.Take(1000).ToArray())
        Assert.Equal("APETAGEX", System.Text.Encoding.ASCII.GetString(b, 1000, 8))
        Assert.Equal(id3v1, b.Skip(b.Length - 128).ToArray())
    End Sub

    <Fact>
    Public Sub TwinVQTagChunksAreReplacedAndTheStreamKept()
        Dim samples As Short() = TestWav.Tone(4096, 2), h As IntPtr, path As String = TestWav.TempPath(".vqf")
        ' The returned chunk is the number of values per encode call; the last slice may be
        ' shorter.
        Dim chunk As Integer = tvqEncoderInit(h, path, 2, 44, 96, 32)
        For i As Integer = 0 To samples.Length - 1 Step chunk
            tvqEncoderEncode(h, samples.Skip(i).Take(chunk).ToArray())
        Next
        tvqEncoderClose(h)
        WriteTwiceAndRead(path)
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = Function(id As String) id
        Dim rate, ch, bits, block, para, max As Integer
        ' & "" makes a Nothing result compare equal to an empty one.
        Assert.Equal("", d.Init(ConverterModule.AudioFormatType.TwinVQ, path, rate, ch, bits, block, para, max) & "")
        Dim buf() As Short = Nothing, got As New List(Of Short)
        While d.DecodeBlock(buf, block) = 0
            got.AddRange(buf)
        End While
        d.Close()
        Assert.Equal(samples, got.ToArray())
    End Sub
End Class
