''' <summary>
''' Checks the rules applied around an encode: normalizing to a percent of full scale, how the
''' WriteMode setting treats an output that already exists, and whether a run stopped from the
''' progress event leaves AudioConverterCore able to run again. Each case writes a generated tone as
''' its source and compares the result text with the language reader's messages. Peak reads an
''' output back through AudioBlockDecoder to measure its loudest sample.
''' </summary>
Public Class ConvertRuleTests
    ''' <summary>
    ''' Decodes the Wave in blocks of 8192 samples until DecodeBlock returns nonzero and keeps the
    ''' largest absolute value seen; the sample is widened to Integer before Math.Abs because Abs of
    ''' Short -32768 would overflow.
    ''' </summary>
    Private Shared Function Peak(ByVal wav As String) As Integer
        Dim d As New AudioBlockDecoder
        d.LangReaderRead = AddressOf LangReaderRead
        Dim rate, ch, bits, block, para, max As Integer
        d.Init(ConverterModule.AudioFormatType.Wave, wav, rate, ch, bits, block, para, max)
        Dim buf(8191) As Short, p As Integer = 0
        While d.DecodeBlock(buf, buf.Length) = 0
            For Each v As Short In buf
                p = Math.Max(p, Math.Abs(CInt(v)))
            Next
        End While
        d.Close()
        Return p
    End Function

    <Fact>
    Public Sub NormalizeScalesThePeakToThePercentOfFullScale()
        AppSetup.Init()
        Dim src As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(8000))
        Dim outNoExt As String = TestWav.TempPath("")
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(src, outNoExt, "Wave [16bit]", "Normalize:50%"))
        ' 50% of full scale is about 32767 / 2 = 16384, so the range allows for rounding on either
        ' side.
        Assert.InRange(Peak(outNoExt & ".wav"), 16000, 16800)
    End Sub

    <Fact>
    Public Sub WriteModesNumberOrRefuseAnExistingOutput()
        AppSetup.Init()
        Dim src As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(2000))
        Dim outNoExt As String = TestWav.TempPath("")
        ' A one-byte file makes the output name already taken before any mode is tried.
        File.WriteAllBytes(outNoExt & ".wav", New Byte() {1})
        ' Mode 1 keeps the existing file and numbers the new output, giving "name (1).wav".
        IniManager.Write("DATA", "WriteMode", 1)
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(src, outNoExt, "Wave [16bit]"))
        Assert.True(File.Exists(outNoExt & " (1).wav"))
        IniManager.Write("DATA", "WriteMode", 2)
        ' Mode 2 refuses the job and returns the Err.ExistFile text.
        Assert.Equal(LangReaderRead("Err.ExistFile"), AppSetup.Convert(src, outNoExt, "Wave [16bit]"))
        IniManager.Write("DATA", "WriteMode", 0)
        Assert.Equal(LangReaderRead("Msg.Comp"), AppSetup.Convert(src, outNoExt, "Wave [16bit]"))
        ' Mode 0 overwrites, so a length above the placeholder's 1 byte shows the file was
        ' replaced.
        Assert.True(New FileInfo(outNoExt & ".wav").Length > 1)
        ' Mode 1 is written back so later tests do not run with the overwrite or refuse mode left
        ' set.
        IniManager.Write("DATA", "WriteMode", 1)
    End Sub

    <Fact>
    Public Sub AStoppedRunLeavesTheConverterReadyForTheNext()
        AppSetup.Init()
        Dim src As String = TestWav.Write(TestWav.TempPath(".wav"), TestWav.Tone(88200))
        Dim conv As New AudioConverterCore
        ' Stops the encode from inside the first progress event, so the first AudioConvert returns
        ' the stop message and the second call on the same object must complete.
        Dim stopNow As AudioConverterCore.ChangeProgressEventHandler = Sub(v, m) conv.StopEncode()
        AddHandler conv.ChangeProgress, stopNow
        Assert.Equal(LangReaderRead("Msg.StopByUser"), conv.AudioConvert(src, TestWav.TempPath(""), "Wave [16bit]", ""))
        RemoveHandler conv.ChangeProgress, stopNow
        Assert.Equal(LangReaderRead("Msg.Comp"), conv.AudioConvert(src, TestWav.TempPath(""), "Wave [16bit]", ""))
    End Sub
End Class
