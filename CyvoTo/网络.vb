Imports System.Net

''' <summary>
''' One form POST (application/x-www-form-urlencoded, UTF-8) to the given address. Send raises
''' ReGet with the reply's text, or with "" when the request fails (the failure goes to the log).
''' </summary>
Public Class HttpPost
    Private ReadOnly 网址 As String
    Private ReadOnly 参数 As List(Of KeyValuePair(Of String, String))
    Public Event ReGet(s As String)

    Public Sub New(url As String, pairs As List(Of KeyValuePair(Of String, String)))
        网址 = url
        参数 = pairs
    End Sub

    Public Sub Send()
        Dim s As String = ""
        Try
            Dim v As New Specialized.NameValueCollection
            参数.ForEach(Sub(p) v.Add(p.Key, p.Value))
            Using w As New WebClient
                s = System.Text.Encoding.UTF8.GetString(w.UploadValues(网址, "POST", v))
            End Using
        Catch ex As Exception
            Tlog.WriteEX(ex)
        End Try
        RaiseEvent ReGet(s)
    End Sub
End Class

''' <summary>
''' Downloads 网络 into the file 本地 in the background. 已完成 brings the percent done as it goes
''' and then 结束, a value above any percent, once the file is whole. The events come on the
''' thread that called 开始 where that thread has a dispatcher. A failure goes to the log.
''' </summary>
Public Class 下载
    Public Const 结束 As Double = 1000
    Public Property 本地 As String = ""
    Public Property 网络 As String = ""
    Public Event 已完成(f As String, v As Double)

    Public Sub 开始()
        Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(本地)))
        Dim w As New WebClient
        AddHandler w.DownloadProgressChanged, Sub(s, e) RaiseEvent 已完成(本地, e.ProgressPercentage)
        AddHandler w.DownloadFileCompleted,
            Sub(s, e)
                w.Dispose()
                If e.Error Is Nothing Then RaiseEvent 已完成(本地, 结束) Else Tlog.WriteEX(e.Error)
            End Sub
        w.DownloadFileAsync(New Uri(网络), 本地)
    End Sub
End Class

''' <summary>
''' A timer loop for a pool thread (持续, as a WaitCallback): it waits 开始 ms, then
''' raises ReB with the tick's count (0, 1, ...) every 间隔 ms until 运行 is set False.
''' While 暂停 is True the ticks pass without ReB.
''' </summary>
Public Class Sleep
    Private ReadOnly 开始 As Integer
    Private ReadOnly 间隔 As Integer
    Public Property 运行 As Boolean = True
    Public Property 暂停 As Boolean = False
    Public Event ReB(i As Integer)

    Public Sub New(开始 As Integer, 间隔 As Integer)
        Me.开始 = 开始
        Me.间隔 = 间隔
    End Sub

    Public Sub 持续(state As Object)
        Threading.Thread.Sleep(开始)
        Dim i As Integer = 0
        Do While 运行
            If Not 暂停 Then RaiseEvent ReB(i) : i += 1
            Threading.Thread.Sleep(间隔)
        Loop
    End Sub
End Class
