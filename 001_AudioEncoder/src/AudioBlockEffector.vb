''' <summary>
''' Applies optional in-place edits to a block of 16-bit samples before encoding: halving
''' interleaved stereo pairs into mono, and scaling by a gain factor. The two flags decide which
''' run, and with both off Effects leaves the buffer untouched. SearchPeekPoint gives the largest
''' absolute sample level, from which a caller can work out that gain.
''' </summary>
Public Class AudioBlockEffector
    Public EnableNormalize As Boolean = False
    Public EnableMixDownToMono As Boolean = False

    ''' <summary>
    ''' Only ever raises MaxPoint, so the caller's starting value is a floor and repeated calls keep
    ''' a running peak across blocks. The Integer conversion makes the absolute value of -32768 safe
    ''' to take.
    ''' </summary>
    Public Sub SearchPeekPoint(ByRef Buffer() As Short, ByRef MaxPoint As Integer)
        Dim v As Short
        For Each v In Buffer
            If Math.Abs(CInt(v)) > MaxPoint Then MaxPoint = Math.Abs(CInt(v))
        Next
    End Sub

    Public Sub Effects(ByRef Buffer() As Short, ByVal Per As Single)
        If (EnableMixDownToMono = False) And (EnableNormalize = False) Then Exit Sub

        Dim outPos As Integer = 0
        Dim LoopLen As Integer = Buffer.GetUpperBound(0)
        Dim SampleStep As Integer
        Dim VolValue As Integer
        If EnableMixDownToMono Then
            SampleStep = 2
            LoopLen -= 1
        Else
            SampleStep = 1
        End If

        Dim I As Integer
        For I = 0 To LoopLen Step SampleStep
            If EnableMixDownToMono Then Buffer(outPos) = (CInt(Buffer(I)) + Buffer(I + 1)) / 2
            If EnableNormalize Then
                ' The gain can push a sample past the Int16 range, so it is clamped into that
                ' range before being stored back.
                VolValue = Buffer(outPos) * Per
                If VolValue > 32767 Then VolValue = 32767
                If VolValue < -32768 Then VolValue = -32768
                Buffer(outPos) = VolValue
            End If
            outPos += 1
        Next I

        If EnableMixDownToMono Then ReDim Preserve Buffer(((Buffer.Length / 2) - 1))
    End Sub
End Class
