' Draws integers in a half-open range from a cryptographic random generator, using rejection so
' that every value in the range is equally likely.
Imports System.Security.Cryptography

Public Class RealRand
    Private ReadOnly csp As RNGCryptoServiceProvider
    Public Sub New()
        Me.csp = New RNGCryptoServiceProvider()
    End Sub

    Public Function [Next](ByVal minValue As Integer, ByVal maxExclusiveValue As Integer) As Integer
        If minValue >= maxExclusiveValue Then
            Throw New ArgumentOutOfRangeException("minValue must be lower than maxExclusiveValue")
        End If

        Dim range As Long = Convert.ToInt64(maxExclusiveValue) - Convert.ToInt64(minValue)
        ' Max is the largest multiple of range not above UInteger.MaxValue. For range 10 it is
        ' 4294967290, so the 6 draws from there upward are rejected and the modulo stays uniform.
        Dim Max As Long = (UInteger.MaxValue \ range) * range

        Dim randomUI As UInt32
        Do While True
            randomUI = Me.GetRandomUInt()
            If randomUI < Max Then
                Exit Do
            End If
        Loop

        Return minValue + randomUI Mod range
    End Function

    Public Function GetRandomUInt() As UInteger
        Return BitConverter.ToUInt32(Me.GenerateRandomBytes(4), 0)
    End Function

    Private Function GenerateRandomBytes(ByVal bytesNumber As Integer) As Byte()
        Dim buffer As Byte() = New Byte(bytesNumber - 1) {}
        Me.csp.GetBytes(buffer)
        Return buffer
    End Function
End Class
