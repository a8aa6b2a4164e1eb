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
    Public Sub EqualBoundsThrow()
        Assert.Throws(Of ArgumentOutOfRangeException)(Function() (New RealRand).Next(3, 3))
    End Sub
End Class
