''' <summary>
''' Queues decoded samples in one Short array kept in reverse order: each new block is reversed and
''' put at the front, so the oldest samples sit at the end. GetBuffer copies them off from there,
''' shrinks the array and reverses them back. Samples thus leave first in, first out and in their
''' original order; Create and Clear empty the queue.
''' </summary>
Public Class BufferSpooler

    Public AllBuffer() As Short
    Public Sub Create()
        AllBuffer = Nothing
    End Sub
    Public Sub AddBuffer(ByVal Buffer() As Short)

        ' The caller's array is reversed in place, not only the stored copy.
        ReverseShorts(Buffer)
        If AllBuffer IsNot Nothing Then
            Dim tmp() As Short = AllBuffer.Clone
            ReDim AllBuffer(AllBuffer.GetUpperBound(0) + Buffer.Length)
            System.Array.Copy(tmp, 0, AllBuffer, Buffer.Length, tmp.Length)
            System.Array.Copy(Buffer, 0, AllBuffer, 0, Buffer.Length)

        Else
            AllBuffer = Buffer.Clone
        End If
    End Sub
    ''' <summary>
    ''' For example, stored [b2,b1,a3,a2,a1] with Length 3 returns [a1,a2,a3] and keeps [b2,b1];
    ''' asking for more than is held returns all of it and that smaller count.
    ''' </summary>
    Public Function GetBuffer(ByRef Buffer() As Short, ByVal Length As Integer) As Integer
        If AllBuffer Is Nothing Then ReDim Buffer(-1) : Return 0
        If AllBuffer.Length > Length Then
            ReDim Buffer(Length - 1)
            System.Array.Copy(AllBuffer, AllBuffer.Length - Length, Buffer, 0, Length)
            ReDim Preserve AllBuffer(AllBuffer.GetUpperBound(0) - Length)
        ElseIf AllBuffer.Length = Length Then
            ReDim Buffer(Length - 1)
            Buffer = AllBuffer.Clone
            Array.Clear(AllBuffer, 0, AllBuffer.Length)
            AllBuffer = Nothing
        Else
            Buffer = AllBuffer.Clone
            Length = Buffer.Length
            Array.Clear(AllBuffer, 0, AllBuffer.Length)
            AllBuffer = Nothing
        End If
        ReverseShorts(Buffer)
        Return Length
    End Function

    ''' <summary>
    ''' Does what System.Array.Reverse does; that one boxes every element under Mono, about half a
    ''' second for one second of stereo audio.
    ''' </summary>
    Private Shared Sub ReverseShorts(ByVal Buffer() As Short)
        Dim Last As Integer = Buffer.Length - 1
        For i As Integer = 0 To Buffer.Length \ 2 - 1
            Dim t As Short = Buffer(i) : Buffer(i) = Buffer(Last - i) : Buffer(Last - i) = t
        Next
    End Sub

    Public Sub Clear()
        If AllBuffer IsNot Nothing Then
            Array.Clear(AllBuffer, 0, AllBuffer.Length)
            AllBuffer = Nothing
        End If
    End Sub
    Public ReadOnly Property BufferLength() As Integer
        Get

            If AllBuffer Is Nothing Then
                Return 0
            Else
                Return AllBuffer.Length
            End If
        End Get
    End Property
End Class
