''' <summary>Makes and reads plain PCM WAV files for the tests.</summary>
Public Module TestWav
    ''' <summary>
    ''' A 440 Hz sine of amplitude 8000 at 44.1 kHz; the phase uses the frame index i \ channels, so
    ''' all channels of a frame share a value.
    ''' </summary>
    Public Function Tone(ByVal count As Integer, Optional ByVal channels As Integer = 1) As Short()
        Dim s(count * channels - 1) As Short
        For i As Integer = 0 To s.Length - 1
            s(i) = CShort(Math.Round(8000 * Math.Sin((i \ channels) * 2 * Math.PI * 440 / 44100)))
        Next
        Return s
    End Function

    ''' <summary>
    ''' The RIFF size is 36 plus the data bytes: 100 samples give n = 200 and 236; bits are always
    ''' 16.
    ''' </summary>
    Public Function Write(ByVal path As String, ByVal samples() As Short, Optional ByVal rate As Integer = 44100, Optional ByVal channels As Integer = 1) As String
        Using bw As New BinaryWriter(File.Create(path))
            Dim n As Integer = samples.Length * 2
            bw.Write("RIFF".ToCharArray()) : bw.Write(36 + n) : bw.Write("WAVEfmt ".ToCharArray())
            bw.Write(16) : bw.Write(CShort(1)) : bw.Write(CShort(channels)) : bw.Write(rate)
            bw.Write(rate * channels * 2) : bw.Write(CShort(channels * 2)) : bw.Write(CShort(16))
            bw.Write("data".ToCharArray()) : bw.Write(n)
            For Each v As Short In samples
                bw.Write(v)
            Next
        End Using
        Return path
    End Function

    ''' <summary>
    ''' An empty ext yields a unique name with no extension.
    ''' </summary>
    Public Function TempPath(ByVal ext As String) As String
        Return System.IO.Path.Combine(System.IO.Path.GetTempPath(), Guid.NewGuid().ToString("N") & ext)
    End Function
End Module
