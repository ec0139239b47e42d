''' <summary>Makes a small FLAC file for the tests, through kzDecoderCore's kzFLAC encoder Declares (the level 8 preset).</summary>
Public Module TestFlac
    Public Function Write(ByVal path As String, ByVal samples() As Short, Optional ByVal channels As Integer = 1) As String
        Dim h As IntPtr
        If Global.kzDecoderCore.ConverterModule.kzFLAC_EncoderInit(h, path, 44100, 16, channels, 12, 4608, 1, 1, 6) <> 0 Then Throw New IOException(path)
        Global.kzDecoderCore.ConverterModule.kzFLAC_EncoderProcess(h, samples, samples.Length \ channels)
        Global.kzDecoderCore.ConverterModule.kzFLAC_EncoderClose(h)
        Return path
    End Function
End Module
