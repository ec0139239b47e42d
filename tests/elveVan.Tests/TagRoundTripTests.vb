''' <summary>
''' Round-trips tags through TagInfoManager and the id3 class on MP3 and WAV files, including inputs
''' laid out as other tools write them, built byte by byte by Id3v2, Bytes and OtherToolWave. After
''' each WAV rewrite AssertDecodesTo checks the PCM still decodes unchanged; AssertSame compares
''' every field but TrackNo.
''' </summary>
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
        ' 4096 zero bytes hold no tag, so the write has to create one.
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
        AssertDecodesTo(samples, path)
        File.Delete(path)
    End Sub

    ' A 2.3 or 2.4 tag as other tools write it: sizes plain in 2.3, sync-safe in 2.4, and ten bytes of padding.
    Private Shared Function Id3v2(ByVal ver As Byte, ByVal ParamArray frames() As Object) As Byte()
        Dim body As New List(Of Byte)
        For i As Integer = 0 To frames.Length - 1 Step 2
            Dim d As Byte() = CType(frames(i + 1), Byte())
            ' Sync-safe size for lengths under 16384: 200 gives 1 * 256 + 72 = 328, written as
            ' bytes 1 and 72.
            Dim n As Integer = If(ver = 4, (d.Length \ 128) * 256 + d.Length Mod 128, d.Length)
            body.AddRange(System.Text.Encoding.ASCII.GetBytes(CStr(frames(i))))
            ' Id, then a four-byte big-endian size with only its low two bytes filled, then two
            ' zero flag bytes.
            body.AddRange({CByte(0), CByte(0), CByte(n \ 256), CByte(n Mod 256), CByte(0), CByte(0)})
            body.AddRange(d)
        Next
        body.AddRange(New Byte(9) {})
        Dim tag As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes("ID3"))
        ' Version, zero revision and flags, then the sync-safe tag size in the last two size
        ' bytes, enough for bodies under 16384 bytes.
        tag.AddRange({ver, CByte(0), CByte(0), CByte(0), CByte(0), CByte(body.Count \ 128), CByte(body.Count Mod 128)})
        tag.AddRange(body)
        tag.AddRange(New Byte(999) {})
        Return tag.ToArray()
    End Function

    Private Shared Function Bytes(ByVal ParamArray parts() As Object) As Byte()
        Dim b As New List(Of Byte)
        For Each p As Object In parts
            If TypeOf p Is String Then b.AddRange(System.Text.Encoding.ASCII.GetBytes(CStr(p))) Else b.AddRange(CType(p, Byte()))
        Next
        Return b.ToArray()
    End Function

    <Fact>
    Public Sub Id3v2TagsOfOtherToolsReadRight()
        Dim path As String = TestWav.TempPath(".mp3")
        Dim le As System.Text.Encoding = System.Text.Encoding.Unicode, be As System.Text.Encoding = System.Text.Encoding.BigEndianUnicode
        ' 2.3: a 255-byte title ending in NULs, a big-endian UTF-16 artist, a UTF-16 comment after its language code.
        File.WriteAllBytes(path, Id3v2(3, "TIT2", Bytes({CByte(0)}, "A Title", New Byte(246) {}),
                                       "TPE1", Bytes({CByte(1), CByte(&HFE), CByte(&HFF)}, be.GetBytes("Artist"), {CByte(0), CByte(0)}),
                                       "COMM", Bytes({CByte(1)}, "eng", {CByte(&HFF), CByte(&HFE), CByte(0), CByte(0), CByte(&HFF), CByte(&HFE)}, le.GetBytes("A comment")),
                                       "TALB", Bytes({CByte(0)}, "An Album", {CByte(0)})))
        ' The reader has to cut the trailing NULs from the title, follow the FE FF byte-order mark
        ' of the artist, and step over COMM's language and empty description.
        Dim t As id3.ID3Tag = New id3().ReadId3v2(path)
        Assert.Equal({"A Title", "Artist", "A comment", "An Album"}, {t.title, t.artist, t.comment, t.album})
        ' 2.4: a 200-byte title, its size sync-safe.
        File.WriteAllBytes(path, Id3v2(4, "TIT2", Bytes({CByte(3)}, "Title 2.4", New Byte(189) {}), "TPE1", Bytes({CByte(3)}, "Artist 2.4")))
        ' Encoding 3 is UTF-8; a reader taking the 2.4 title size as plain would read 328, not
        ' 200, and run into the next frame.
        t = New id3().ReadId3v2(path)
        Assert.Equal({"Title 2.4", "Artist 2.4"}, {t.title, t.artist})
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub Id3CallsOnAMissingFileOrAnEmptyFieldGiveTheirResults()
        ' A file in a folder that does not exist, so every call fails to open it.
        Dim missing As String = System.IO.Path.Combine(TestWav.TempPath(""), "x.mp3")
        Dim id As New id3
        ' Each call fails its own way: err, a tag with Nothing fields, and 1 from SaveId3v1.
        Assert.Equal(id3.TagVersion.err, id.CheckTag(missing))
        Assert.Null(id.ReadId3v2(missing).title)
        Assert.Null(id.ReadId3v1(missing, id3.TagVersion.tagVer11).title)
        Assert.Equal(1, id.SaveId3v1(missing, New id3.ID3Tag))
        ' Fields left Nothing are written empty, and the block is whole.
        Dim path As String = TestWav.TempPath(".mp3")
        File.WriteAllBytes(path, New Byte(999) {})
        Dim t As New id3.ID3Tag
        t.title = "Only a title"
        Assert.Equal(0, id.SaveId3v1(path, t))
        ' A 1000-byte file without a tag gains the 128-byte ID3v1 block: 1128 bytes.
        Assert.Equal(1128, New FileInfo(path).Length)
        Assert.Equal("Only a title", New TagInfoManager(path).ReadTagInfo().Title)
        File.Delete(path)
    End Sub

    ' A WAV as other tools write it: an 18-byte fmt chunk, then the chunks given before and after the data.
    Private Shared Function OtherToolWave(ByVal samples() As Short, ByVal before() As Byte, ByVal after() As Byte) As String
        Dim path As String = TestWav.TempPath(".wav")
        Using bw As New BinaryWriter(File.Create(path))
            ' The RIFF size starts as 0 and is patched once the full length is known.
            bw.Write("RIFF".ToCharArray()) : bw.Write(0) : bw.Write("WAVEfmt ".ToCharArray()) : bw.Write(18)
            ' PCM, mono, 44100 Hz, 88200 bytes a second, 2-byte frames, 16 bits, then a zero
            ' extension size to fill 18 bytes.
            bw.Write(CShort(1)) : bw.Write(CShort(1)) : bw.Write(44100) : bw.Write(88200) : bw.Write(CShort(2)) : bw.Write(CShort(16)) : bw.Write(CShort(0))
            bw.Write(before) : bw.Write("data".ToCharArray()) : bw.Write(samples.Length * 2)
            For Each v As Short In samples
                bw.Write(v)
            Next
            bw.Write(after)
            bw.BaseStream.Position = 4 : bw.Write(CInt(bw.BaseStream.Length - 8))
        End Using
        Return path
    End Function

    <Fact>
    Public Sub ListChunkOnAWaveOfAnotherToolKeepsItsChunks()
        Dim samples As Short() = TestWav.Tone(4410)
        Dim after As Byte() = Bytes("zzzz", {CByte(4), CByte(0), CByte(0), CByte(0), CByte(1), CByte(2), CByte(3), CByte(4)})
        ' One file has fact before data and an unknown zzzz chunk after; the other an existing
        ' LIST INFO chunk before data and nothing after.
        Dim files As String() = {OtherToolWave(samples, Bytes("fact", {CByte(4), CByte(0), CByte(0), CByte(0)}, BitConverter.GetBytes(samples.Length)), after),
                                 OtherToolWave(samples, Bytes("LIST", {CByte(16), CByte(0), CByte(0), CByte(0)}, "INFOISFT", {CByte(4), CByte(0), CByte(0), CByte(0)}, "Lavf"), {})}
        ' With no LIST present the new one goes last; an existing LIST is replaced where it
        ' stands.
        Dim chunks As String() = {"fmt factdatazzzzLIST", "fmt LISTdata"}
        For i As Integer = 0 To 1
            Dim path As String = files(i)
            Call New TagInfoManager(path).WriteTagInfo(Sample())
            Dim t As TagInfoManager.TagInfo = Sample()
            t.Title = "Second"
            Call New TagInfoManager(path).WriteTagInfo(t)
            AssertSame(t, New TagInfoManager(path).ReadTagInfo())
            Dim b As Byte() = File.ReadAllBytes(path)
            Assert.Equal(b.Length - 8, BitConverter.ToInt32(b, 4))
            ' The chunks follow one another to the end of the file, the new LIST in the old one's place or last.
            Dim ids As String = "", pos As Integer = 12
            ' Walks the chunks from offset 12, past RIFF, size and WAVE, adding 8 plus each
            ' chunk's size.
            While pos + 8 <= b.Length
                ids &= System.Text.Encoding.ASCII.GetString(b, pos, 4)
                pos += 8 + BitConverter.ToInt32(b, pos + 4)
            End While
            ' Ending exactly at the file length leaves no stray bytes.
            Assert.Equal(chunks(i), ids) : Assert.Equal(b.Length, pos)
            ' 58 is 12 for the RIFF header, 26 for fmt, 12 for fact and 8 for the data header, so
            ' zzzz follows the 8820 sample bytes.
            If i = 0 Then Assert.Equal(after, b.Skip(58 + samples.Length * 2).Take(after.Length).ToArray())
            AssertDecodesTo(samples, path)
            File.Delete(path)
        Next
    End Sub

    ''' <summary>
    ''' Decodes the whole file as one block of samples.Length values, so a rewrite that moved or cut
    ''' the data chunk shows up as a mismatch.
    ''' </summary>
    Private Shared Sub AssertDecodesTo(ByVal samples As Short(), ByVal path As String)
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = Function(id As String) id
        Dim rate, ch, bits, block, para, max As Integer
        Assert.True(String.IsNullOrEmpty(d.Init(ConverterModule.AudioFormatType.Wave, path, rate, ch, bits, block, para, max)))
        Dim buf(samples.Length - 1) As Short
        d.DecodeBlock(buf, buf.Length)
        d.Close()
        Assert.Equal(samples, buf)
    End Sub
End Class
