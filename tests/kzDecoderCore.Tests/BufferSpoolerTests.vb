''' <summary>
''' Once drained, GetBuffer returns 0 and leaves buf an empty array rather than Nothing or the
''' earlier samples.
''' </summary>
Public Class BufferSpoolerTests
    <Fact>
    Public Sub GetBufferOnAnEmptySpoolerGivesNoSamples()
        Dim s As New BufferSpooler, buf() As Short = Nothing
        s.AddBuffer(New Short() {1, 2, 3})
        Assert.Equal(3, s.GetBuffer(buf, 3))
        Assert.Equal(New Short() {1, 2, 3}, buf)
        Assert.Equal(0, s.GetBuffer(buf, 3))
        Assert.Empty(buf)
    End Sub
End Class
