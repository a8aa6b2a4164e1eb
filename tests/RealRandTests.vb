Public Class RealRandTests
    <Fact>
    Public Sub NextStaysInRange()
        Dim r As New RealRand
        For i = 1 To 200
            Dim v = r.Next(1, 7)
            Assert.InRange(v, 1, 6)
        Next
    End Sub

    <Fact>
    Public Sub NextIsEvenOverAWideRange()
        ' The lowest third of this range must come up about a third of the time, not half.
        Dim r As New RealRand
        Dim low = 0
        For i = 1 To 800
            If r.Next(Integer.MinValue, 1 << 30) < Integer.MinValue + (1 << 30) Then low += 1
        Next
        Assert.InRange(low, 210, 330)
    End Sub

    <Fact>
    Public Sub EqualBoundsThrow()
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() (New RealRand).Next(3, 3))
    End Sub
End Class
