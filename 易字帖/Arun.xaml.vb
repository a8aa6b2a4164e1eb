Imports System.Windows
Imports System.Windows.Media.Animation
Imports System.Windows.Threading
Imports CyvoTo
Public Class Arun
    ''' <summary>
    ''' Set to True just before the updater is launched, when the server reports a newer version.
    ''' </summary>
    Private RunUp As Boolean = False
    Public Delegate Sub ShowWin()
    ''' <summary>
    ''' On load, the main window is opened straight away through the dispatcher; DbUp and VerSion do
    ''' not run from this handler.
    ''' </summary>
    Private Sub Arun_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        Dim sw As ShowWin = AddressOf RunMain '用委托函数,避免未知错乱
        Me.Dispatcher.Invoke(sw)
    End Sub
    ''' <summary>
    ''' If 文件.大小 of the database under lib is below 55000000, the file is downloaded to that same
    ''' path and VerSion waits for the progress callback; otherwise VerSion runs at once.
    ''' </summary>
    Private Sub DbUp()
        Dim dbp As String = System.AppDomain.CurrentDomain.BaseDirectory & "\lib\zitie.db"
        If 文件.大小(dbp) < 55000000 Then
            Dim d As New 下载
            AddHandler d.已完成, AddressOf 下载_已完成
            d.本地 = dbp
            d.网络 = "http://api.copybook.example/dbdata/zitie.db"
            d.开始()
        Else
            VerSion()
        End If
    End Sub
    ''' <summary>
    ''' Each progress report updates the status text with v as given; VerSion follows only once v
    ''' exceeds 200, so a report of v = 100 changes the text but does not go on.
    ''' </summary>
    Private Sub 下载_已完成(ByVal f As String, ByVal v As Double)
        Me.RealText.Text = "正在更新数据库，已完成：" & v & "%,请稍后……"
        If v > 200 Then VerSion()
    End Sub
    ''' <summary>
    ''' Posts Action=Version and Over=MyVer to Comm.Server on a new thread; the reply arrives in
    ''' post_ReGet through ReGet. Only exceptions raised while setting up are caught and logged
    ''' here.
    ''' </summary>
    Private Sub VerSion()
        Try
            Dim pp As New List(Of KeyValuePair(Of String, String))
            pp.Add(New KeyValuePair(Of String, String)("Action", "Version"))
            pp.Add(New KeyValuePair(Of String, String)("Over", MyVer))
            Dim post As New HttpPost(Comm.Server, pp)
            AddHandler post.ReGet, AddressOf post_ReGet
            Dim t As New System.Threading.Thread(AddressOf post.Send)
            t.Start()
        Catch ex As Exception
            Tlog.WriteEX(ex)
        End Try
    End Sub
    ''' <summary>
    ''' The reply may arrive on the worker thread, so RunMain is marshalled to the UI thread. For
    ''' example, with MyVer 4, a reply of "5" starts upDate.exe and End stops the process. A reply
    ''' of "4" opens the main window. A non-numeric reply makes CInt throw, and the main window
    ''' opens as well.
    ''' </summary>
    Private Sub post_ReGet(s As String)
        Try
            If CInt(s) > MyVer Then
                RunUp = True
                Tlog.WriteLine("ServerHigh")
                System.Diagnostics.Process.Start(System.AppDomain.CurrentDomain.BaseDirectory & "upDate.exe")
                End
            Else
                Tlog.WriteLine("ServerLow")
                Dim sw As ShowWin = AddressOf RunMain '用委托函数,避免未知错乱
                Me.Dispatcher.Invoke(sw)
            End If
        Catch ex As Exception
            Dim sw As ShowWin = AddressOf RunMain '用委托函数,避免未知错乱
            Me.Dispatcher.Invoke(sw)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True only when the Base/Ready setting, after 替换.转数字, equals 1.
    ''' </summary>
    Private Function 跳过() As Boolean
        If CInt(替换.转数字(Setting.Read("Base", "Ready", ""))) = 1 Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' When MainWindow raises CloseFrom, this window closes too; a failure while creating or
    ''' showing the main window is logged and no window appears.
    ''' </summary>
    Private Sub RunMain()
        Try
            Dim w As New MainWindow
            AddHandler w.CloseFrom, AddressOf W_CloseFrom
            w.Show()
        Catch ex As Exception
            Tlog.WriteEX(ex)
        End Try
    End Sub
    Private Sub W_CloseFrom()
        Me.Close()
    End Sub
End Class
