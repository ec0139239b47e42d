''' <summary>Makes a small Ogg Vorbis file for the tests, through kzDecoderCore's encoder Declares.</summary>
Public Module TestOgg
    Public Function Write(ByVal path As String, ByVal samples() As Short, Optional ByVal channels As Integer = 1) As String
        Dim h As IntPtr
        ' ei carries the output file and quality, wi the layout of the PCM handed in.
        Dim ei As New Global.kzDecoderCore.ConverterModule.encode_info
        Dim wi As New Global.kzDecoderCore.ConverterModule.in_wave_info
        ei.OutputFile = path : ei.ManagementMode = 0 : ei.Quality = 0.5
        wi.SamplesPerSec = 44100 : wi.BitPerSample = 16 : wi.Channels = channels
        If Global.kzDecoderCore.ConverterModule.kzOgg_Vorbis_EncoderInit(h, ei, wi) <> 0 Then Throw New IOException(path)
        ' Given the byte count, two per Short, and the frame count: 8 stereo values pass 16 and 4.
        Global.kzDecoderCore.ConverterModule.kzOgg_Vorbis_EncoderEncode(h, samples, samples.Length * 2, samples.Length \ channels)
        Global.kzDecoderCore.ConverterModule.kzOgg_Vorbis_EncoderClose(h)
        Return path
    End Function
End Module
