Imports System.Security.Cryptography

''' <summary>
''' DES (CBC, PKCS7) over the text that the program's 底格, sheet and .ezt files carry, written as
''' hex. The key's first 8 bytes (UTF-8, zero-filled) are both key and IV.
''' </summary>
Public Class MyDes
    Public Enum 编码类型
        Hex
    End Enum

    Private Shared _密钥 As String
    ''' <summary>
    ''' The key of the program's files: the setting Base/DesKey unless it is set here; where the
    ''' setting is empty, the key that the program's files name.
    ''' </summary>
    Public Shared Property 密钥 As String
        Get
            If _密钥 Is Nothing Then _密钥 = Setting.Read("Base", "DesKey", "")
            If _密钥 = "" Then _密钥 = "YOUR_DES_KEY"
            Return _密钥
        End Get
        Set(value As String)
            _密钥 = value
        End Set
    End Property

    ''' <summary>
    ''' The hex cipher text that Des密文解密 decrypts.
    ''' </summary>
    Public Property InPutS As String = ""
    ''' <summary>
    ''' Raised by Des密文解密 with ("OK", the text) or ("Error", the reason).
    ''' </summary>
    Public Event 解密结果(n As String, s As String)

    Public Function decrypt(s As String, t As 编码类型) As String
        Return 解密(Enumerable.Range(0, s.Length \ 2).Select(Function(i) Convert.ToByte(s.Substring(i * 2, 2), 16)).ToArray, 密钥)
    End Function

    Public Sub Des密文解密()
        Try
            RaiseEvent 解密结果("OK", decrypt(InPutS, 编码类型.Hex))
        Catch ex As Exception
            RaiseEvent 解密结果("Error", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The text encrypted with the key of the program's files, as hex.
    ''' </summary>
    Friend Shared Function 加密(s As String) As String
        Return BitConverter.ToString(变换(System.Text.Encoding.UTF8.GetBytes(s), 密钥, True)).Replace("-", "")
    End Function

    Friend Shared Function 解密(b As Byte(), key As String) As String
        Return System.Text.Encoding.UTF8.GetString(变换(b, key, False))
    End Function

    Private Shared Function 变换(b As Byte(), key As String, 加 As Boolean) As Byte()
        Dim k(7) As Byte
        Dim kb = System.Text.Encoding.UTF8.GetBytes(key)
        Array.Copy(kb, k, Math.Min(8, kb.Length))
        Using d As New DESCryptoServiceProvider
            Using c = If(加, d.CreateEncryptor(k, k), d.CreateDecryptor(k, k))
                Return c.TransformFinalBlock(b, 0, b.Length)
            End Using
        End Using
    End Function
End Class

''' <summary>
''' Decrypts a file of raw DES bytes with TheKey, on the caller's thread, and hands the text on
''' through ReturnStr.
''' </summary>
Public Class DesDecryptor
    Private ReadOnly 路径 As String
    Public Property TheKey As String
    Public Event ReturnStr(s As String)

    Public Sub New(key As String, path As String)
        TheKey = key
        路径 = path
    End Sub

    Public Sub ReadStr()
        RaiseEvent ReturnStr(MyDes.解密(File.ReadAllBytes(路径), TheKey))
    End Sub
End Class

''' <summary>
''' Reads and writes a sheet file: the object as JSON, encrypted as MyDes does.
''' </summary>
Public Class MyJson
    Public Property Obj As Object
    Public Property Path As String = ""

    ''' <summary>
    ''' The JSON text of the file, decrypted.
    ''' </summary>
    Public Function ReadJsonD() As String
        Return New MyDes().decrypt(File.ReadAllText(Path).Trim, MyDes.编码类型.Hex)
    End Function
End Class

''' <summary>
''' The forms in which the program writes a sheet's JSON into a file.
''' </summary>
Public Module 协议
    ''' <summary>
    ''' Every character outside ASCII as \uXXXX, so JSON text stays the same JSON and fits a PNG
    ''' text chunk.
    ''' </summary>
    Public Function 汉字转UT(s As String) As String
        Dim b As New System.Text.StringBuilder
        For Each c In s
            If AscW(c) < 128 Then b.Append(c) Else b.Append("\u" & Convert.ToInt32(c).ToString("x4"))
        Next
        Return b.ToString
    End Function

    ''' <summary>
    ''' The text encrypted for a saved sheet, as MyDes.Des密文解密 reads it back.
    ''' </summary>
    Public Function 存储(s As String) As String
        Return MyDes.加密(s)
    End Function
End Module
