Imports System.Windows.Media.Imaging

''' <summary>
''' What the program asks of a file: its kind by suffix, its size, its picture.
''' </summary>
Public Class 文件
    Public Enum 后缀类型
        其他
        Jpg
        Png
        pyz
    End Enum

    ''' <summary>
    ''' The kind of the file by its suffix, in any case; .jpeg counts as Jpg.
    ''' </summary>
    Public Shared Function 后缀(f As String) As 后缀类型
        Select Case Path.GetExtension(f).ToLower
            Case ".jpg", ".jpeg" : Return 后缀类型.Jpg
            Case ".png" : Return 后缀类型.Png
            Case ".pyz" : Return 后缀类型.pyz
            Case Else : Return 后缀类型.其他
        End Select
    End Function

    ''' <summary>
    ''' The size in bytes; 0 where the file is missing.
    ''' </summary>
    Public Shared Function 大小(f As String) As Long
        Return If(File.Exists(f), New FileInfo(f).Length, 0)
    End Function

    ''' <summary>
    ''' The picture in the file, read whole so the file stays free.
    ''' </summary>
    Public Shared Function 图片(f As String) As BitmapImage
        Dim b As New BitmapImage
        b.BeginInit()
        b.CacheOption = BitmapCacheOption.OnLoad
        b.UriSource = New Uri(Path.GetFullPath(f))
        b.EndInit()
        b.Freeze()
        Return b
    End Function
End Class

''' <summary>
''' Writes FileValue as the whole of FileName.
''' </summary>
Public Class WR
    Public Property FileName As String = ""
    Public Property FileValue As String = ""

    Public Sub Create()
        Call New Text().CreatNewFile(FileName, FileValue)
    End Sub
End Class

''' <summary>
''' Folders: choose a file in one, make one, list the files in one.
''' </summary>
Public Class Ford
    ''' <summary>
    ''' The file chosen in an open-file dialog that starts in the folder and shows the filter's
    ''' files; "" when the dialog is cancelled.
    ''' </summary>
    Public Function GetAs(folder As String, filter As String) As String
        Dim d As New Microsoft.Win32.OpenFileDialog With {.InitialDirectory = folder, .Filter = filter}
        Return If(d.ShowDialog() = True, d.FileName, "")
    End Function

    ''' <summary>
    ''' Makes the folder and every missing folder above it.
    ''' </summary>
    Public Sub BulidMoreFord(p As String)
        Directory.CreateDirectory(p)
    End Sub

    ''' <summary>
    ''' The files in the folder, and in all folders below it when 子目录 is True.
    ''' </summary>
    Public Function GetAllFF(p As String, 子目录 As Boolean) As List(Of FileInfo)
        Return New DirectoryInfo(p).GetFiles("*", If(子目录, SearchOption.AllDirectories, SearchOption.TopDirectoryOnly)).ToList
    End Function
End Class

''' <summary>
''' Paths relative to the program.
''' </summary>
Public Class 寻址
    ''' <summary>
    ''' Drops the program's folder from every path in the text, as written plainly or escaped in
    ''' JSON, so a saved sheet names its files relative to the program.
    ''' </summary>
    Public Shared Function 转相对(s As String) As String
        Dim d As String = AppDomain.CurrentDomain.BaseDirectory
        Return s.Replace(d.Replace("\", "\\"), "").Replace(d, "")
    End Function
End Class

''' <summary>
''' Times as Unix seconds and as file names.
''' </summary>
Public Class Unix
    ''' <summary>
    ''' The Unix time (seconds) n days from now; Unix(0) is now.
    ''' </summary>
    Public Shared Function Unix(n As Integer) As Long
        Return DateTimeOffset.UtcNow.AddDays(n).ToUnixTimeSeconds
    End Function

    ''' <summary>
    ''' Now as yyyyMMddHHmmss, for a file name.
    ''' </summary>
    Public Shared Function NowToStr() As String
        Return Now.ToString("yyyyMMddHHmmss")
    End Function
End Class

''' <summary>
''' Sine, cosine and tangent of an angle in degrees.
''' </summary>
Public Class Triangle
    Public Shared Function Sin(度 As Double) As Double
        Return Math.Sin(度 * Math.PI / 180)
    End Function

    Public Shared Function Cos(度 As Double) As Double
        Return Math.Cos(度 * Math.PI / 180)
    End Function

    Public Shared Function Tan(度 As Double) As Double
        Return Math.Tan(度 * Math.PI / 180)
    End Function
End Class
