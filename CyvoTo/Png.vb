Namespace EXIF
    ''' <summary>
    ''' The text a picture file carries: a JPEG's comment (COM) segment, a PNG's tEXt chunk under
    ''' the keyword "Comment" (its text as UTF-8 bytes).
    ''' </summary>
    Public Class Img
        Private Const 关键字 As String = "Comment"

        ''' <summary>
        ''' The first comment of the JPEG; "" where it has none.
        ''' </summary>
        Public Shared Function extractComment(f As String) As String
            Dim b = File.ReadAllBytes(f)
            Dim i = 2
            Do While i + 4 <= b.Length AndAlso b(i) = &HFF
                Dim m = b(i + 1)
                If m = &HD9 OrElse m = &HDA Then Exit Do
                If m = &H1 OrElse (m >= &HD0 AndAlso m <= &HD7) Then i += 2 : Continue Do
                Dim n = b(i + 2) * 256 + b(i + 3)
                If m = &HFE Then Return System.Text.Encoding.UTF8.GetString(b, i + 4, n - 2)
                i += 2 + n
            Loop
            Return ""
        End Function

        ''' <summary>
        ''' The text of the PNG's "Comment" chunk; "" where it has none.
        ''' </summary>
        Public Shared Function 读PNG(f As String) As String
            For Each c In 块(File.ReadAllBytes(f))
                Dim t = 文本(c)
                If t IsNot Nothing Then Return t
            Next
            Return ""
        End Function

        ''' <summary>
        ''' Writes s as the PNG's "Comment" chunk, in place of the one it had, before IEND.
        ''' </summary>
        Public Shared Sub 写PNG(f As String, s As String)
            Dim b = File.ReadAllBytes(f)
            Dim o As New List(Of Byte)(b.Take(8))
            Dim d As New List(Of Byte)(System.Text.Encoding.ASCII.GetBytes(关键字 & vbNullChar))
            d.AddRange(System.Text.Encoding.UTF8.GetBytes(s))
            For Each c In 块(b)
                If 文本(c) IsNot Nothing Then Continue For
                If System.Text.Encoding.ASCII.GetString(c, 4, 4) = "IEND" Then o.AddRange(新块("tEXt", d.ToArray))
                o.AddRange(c)
            Next
            File.WriteAllBytes(f, o.ToArray)
        End Sub

        ''' <summary>
        ''' The chunks after the signature, each whole: length, type, data, CRC.
        ''' </summary>
        Private Shared Iterator Function 块(b As Byte()) As IEnumerable(Of Byte())
            Dim i = 8
            Do While i + 12 <= b.Length
                Dim n = CInt(b(i)) << 24 Or CInt(b(i + 1)) << 16 Or CInt(b(i + 2)) << 8 Or b(i + 3)
                Dim c(n + 11) As Byte
                Array.Copy(b, i, c, 0, n + 12)
                Yield c
                i += n + 12
            Loop
        End Function

        ''' <summary>
        ''' The text of a "Comment" tEXt chunk; Nothing for any other chunk.
        ''' </summary>
        Private Shared Function 文本(c As Byte()) As String
            Dim k = 关键字.Length
            If System.Text.Encoding.ASCII.GetString(c, 4, 4) <> "tEXt" OrElse c.Length < k + 13 Then Return Nothing
            If System.Text.Encoding.ASCII.GetString(c, 8, k + 1) <> 关键字 & vbNullChar Then Return Nothing
            Return System.Text.Encoding.UTF8.GetString(c, 9 + k, c.Length - 13 - k)
        End Function

        Private Shared Function 新块(类型 As String, d As Byte()) As Byte()
            Dim t = System.Text.Encoding.ASCII.GetBytes(类型).Concat(d).ToArray
            Dim crc As UInteger = &HFFFFFFFFUI
            For Each x In t
                crc = crc Xor x
                For j = 1 To 8
                    crc = If((crc And 1UI) = 1UI, (crc >> 1) Xor &HEDB88320UI, crc >> 1)
                Next
            Next
            crc = Not crc
            Return 大端(d.Length).Concat(t).Concat(大端(crc)).ToArray
        End Function

        Private Shared Function 大端(n As UInteger) As Byte()
            Return {CByte(n >> 24), CByte((n >> 16) And &HFF), CByte((n >> 8) And &HFF), CByte(n And &HFF)}
        End Function
    End Class
End Namespace
