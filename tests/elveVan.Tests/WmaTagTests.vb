''' <summary>
''' Rewrites tags in a copy of a tagged WMA file and checks what else changes. DataPart drops the
''' header object, whose 64-bit size follows its 16-byte GUID at offset 16, so its result before and
''' after the write shows the data part untouched.
''' </summary>
Public Class WmaTagTests
    ' data/ffmpeg.wma: 0.3 s of tone made by Debian's ffmpeg (wmav2, 32 kbps), tagged there with
    ' title "Old Title" and genre "Rock".
    Private Shared Function CopyOfTestFile() As String
        Dim path As String = TestWav.TempPath(".wma")
        File.Copy(System.IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "data", "ffmpeg.wma"), path)
        Return path
    End Function

    Private Shared Function DataPart(ByVal path As String) As Byte()
        Dim b() As Byte = File.ReadAllBytes(path)
        Dim headerSize As Integer = CInt(BitConverter.ToInt64(b, 16))
        Return b.Skip(headerSize).ToArray()
    End Function

    <Fact>
    Public Sub TagsWrittenToAWmaReadBackAndTheDataStays()
        Dim path As String = CopyOfTestFile()
        Dim data() As Byte = DataPart(path)
        Assert.Equal("Old Title", New TagInfoManager(path).ReadTagInfo().Title)
        Call New TagInfoManager(path).WriteTagInfo(New TagInfoManager.TagInfo("Title ü", "Artist", "Album", "Comment", "2003", "7", "Jazz"))
        Dim t As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal(New TagInfoManager.TagInfo("Title ü", "Artist", "Album", "Comment", "2003", "7", "Jazz"), t)
        Assert.Equal(data, DataPart(path))
        ' 30 + 40 reaches the file size field of a File Properties object placed first: 30 bytes
        ' of header object fields, then its GUID, size and file id; it must equal the new length.
        Assert.Equal(CLng(File.ReadAllBytes(path).Length), BitConverter.ToInt64(File.ReadAllBytes(path), 30 + 40))
        File.Delete(path)
    End Sub

    <Fact>
    Public Sub EmptyFieldsKeepTheOldValues()
        Dim path As String = CopyOfTestFile()
        ' Only Artist is non-empty; the title and genre the file came with must survive.
        Call New TagInfoManager(path).WriteTagInfo(New TagInfoManager.TagInfo("", "Artist", "", "", "", "", ""))
        Dim t As TagInfoManager.TagInfo = New TagInfoManager(path).ReadTagInfo()
        Assert.Equal("Old Title", t.Title) : Assert.Equal("Rock", t.Genre) : Assert.Equal("Artist", t.Artist)
        File.Delete(path)
    End Sub
End Class
