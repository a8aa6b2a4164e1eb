Imports System.IO

''' <summary>
''' One text file: made where it is missing, written whole, or read a line at a time.
''' </summary>
Public Class Text
    Dim FileName As String = ""
    ''' <summary>
    ''' Milliseconds GetByL waits after each line it hands on.
    ''' </summary>
    Public _ThSleep As Integer = 0
    ''' <summary>
    ''' GetByL raises ("RunList", line) for each line and ("Over", line) for the last one.
    ''' </summary>
    Public Event MyEvent(ByVal a As String, ByVal s As String)

    Public Sub New()
    End Sub

    Public Sub New(f As String)
        FileName = f
    End Sub

    ''' <summary>
    ''' Makes the file, and its folder, where it is missing. An existing file is left as it is.
    ''' </summary>
    Public Sub CreatFile()
        If File.Exists(FileName) Then Return
        Dim d As String = Path.GetDirectoryName(Path.GetFullPath(FileName))
        If Not Directory.Exists(d) Then Directory.CreateDirectory(d)
        File.Create(FileName).Close()
    End Sub

    ''' <summary>
    ''' Writes the text as the whole file, in UTF-8, replacing what was there.
    ''' </summary>
    Public Sub CreatNewFile(f As String, s As String)
        FileName = f
        CreatFile()
        File.WriteAllText(f, s, System.Text.Encoding.UTF8)
    End Sub

    Public Sub GetByL()
        Dim lines As String() = File.ReadAllLines(FileName)
        For i As Integer = 0 To lines.Length - 1
            RaiseEvent MyEvent(IIf(i = lines.Length - 1, "Over", "RunList"), lines(i))
            If _ThSleep > 0 Then Threading.Thread.Sleep(_ThSleep)
        Next
    End Sub
End Class
