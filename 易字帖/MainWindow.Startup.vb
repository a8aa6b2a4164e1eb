' Startup and event plumbing for the main window. On Loaded it applies button styles, routes most
' child panels' 返回指令 events to the single 主容器_返回指令 handler, and then runs a fixed chain of startup
' routines. The proxy id is fetched on a thread-pool thread and passed back through the Dispatcher
' before it is stored. String commands from PowerEve open dialogs or exit the process. Input
' callbacks write into 主参数 first and then push the change to 主容器 or 主面板, and most failures are
' only logged through Tlog.
Imports System.ComponentModel
Imports System.Threading
Imports System.Windows
Imports CyvoTo
Imports FenmetraControls
Imports FenmetraPanel
Imports Newtonsoft.Json
Imports ZitieControl

Partial Public Class MainWindow
    Inherits WindowBase


    Private Sub MainWindow_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        VipBtn.Style = TryCast(VipBtn.FindResource("BiShuIBtnStyle"), Style)
        BindBtn.Style = TryCast(BindBtn.FindResource("BiShuIBtnStyle"), Style)
        VerSion()

        ' Everything runs inside one Try, so an exception in any AddHandler or startup routine
        ' skips all the steps after it, and the error is only logged.
        Try
            AddHandler 打印.返回指令, AddressOf 主容器_返回指令
            AddHandler 控笔.返回指令, AddressOf 主容器_返回指令
            AddHandler 手写.返回指令, AddressOf 主容器_返回指令

            AddHandler 尺寸.返回指令, AddressOf 主容器_返回指令
            AddHandler DgSel.返回指令, AddressOf 主容器_返回指令

            AddHandler 生成.返回指令, AddressOf 主容器_返回指令
            AddHandler 笔画.返回指令, AddressOf 主容器_返回指令
            AddHandler 部首.返回指令, AddressOf 主容器_返回指令
            AddHandler 部选.返回指令, AddressOf 主容器_返回指令
            ' 输入, 组词, 拼音 and 造句 also raise their own ReCon and ReCard events, which go to separate
            ' handlers instead of the shared dispatcher.
            AddHandler 输入.ReCon, AddressOf 输入_ReCon
            AddHandler 输入.返回指令, AddressOf 主容器_返回指令
            AddHandler 流输.返回指令, AddressOf 主容器_返回指令
            AddHandler 组词.ReCard, AddressOf 组词_ReCard
            AddHandler 拼音.ReCard, AddressOf 拼音_ReCard
            AddHandler 造句.ReCard, AddressOf 结构_ReCard
            AddHandler 定制.返回指令, AddressOf 主容器_返回指令

            AddHandler 底设.返回指令, AddressOf 主容器_返回指令
            AddHandler 散点.返回指令, AddressOf 主容器_返回指令
            AddHandler 区块.返回指令, AddressOf 主容器_返回指令
            AddHandler 纸设.返回指令, AddressOf 主容器_返回指令
            AddHandler 音组.返回指令, AddressOf 主容器_返回指令

            AddHandler 结构.返回指令, AddressOf 主容器_返回指令
            AddHandler 行列.返回指令, AddressOf 主容器_返回指令
            AddHandler 手笔.返回指令, AddressOf 主容器_返回指令
            AddHandler 字选.返回指令, AddressOf 主容器_返回指令
            AddHandler 字号.返回指令, AddressOf 主容器_返回指令
            AddHandler 解析.返回指令, AddressOf 主容器_返回指令
            AddHandler 笔势.返回指令, AddressOf 主容器_返回指令
            AddHandler 常文.返回指令, AddressOf 主容器_返回指令
            AddHandler 笔顺.返回指令, AddressOf 主容器_返回指令
            AddHandler PN.数据执行, AddressOf PN_可否执行
            AddHandler 停滞.数据执行, AddressOf 停滞_可否执行
            AddHandler 主参数.返回控件, AddressOf 主参数_返回控件
            NowVer.Text = "版本：B" & PubVer
            ' The order matters: Getini can open a modal dialog that blocks everything below until
            ' it closes, and CloseFrom(True) is raised only if every earlier step returned without
            ' throwing.
            Getini()
            WhileUid()
            WhileOn()
            Sopen()
            Proxy()
            GetLock()
            RaiseEvent CloseFrom(True)
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try

    End Sub


    Private Sub Ceshi_PropertyChanged(sender As Object, e As PropertyChangedEventArgs)
    End Sub

    Private Sub Bh()
        Try
            Int("wo ")
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try

    End Sub

    Private Sub Proxy()
        Try
            Dim p As New ZitieControl.Proxy
            AddHandler p.ReProXY, AddressOf Px_ReProXY
            ' p.Id runs on a thread-pool thread, so ReProXY can fire off the UI thread.
            ThreadPool.QueueUserWorkItem(AddressOf p.Id)
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try

    End Sub

    Private Sub Px_ReProXY(s As String)
        ' Dispatcher.Invoke runs setProxy synchronously on the UI thread, which lets it set
        ' properties on 主容器 and wx.
        Me.Dispatcher.Invoke(New ProHandler(AddressOf setProxy), s)
    End Sub
    Private Sub setProxy(s As String)
        ' Stripping CR and LF turns a reply such as "abc" followed by a line break into "abc". The
        ' same cleaned value then reaches the settings file, SaleId, wx.Proxy and Comm.ProXy.
        s = s.Replace(vbCr, "").Replace(vbLf, "")
        CyvoTo.Setting.Write("Base", "SUP", s)
        主容器.SaleId = s
        wx.Proxy = s
        Comm.ProXy = s
    End Sub

    Private Sub MainWindow_PowerEve(s As String) Handles Me.PowerEve
        ' Commands arrive as plain strings, and a string that matches no case is ignored.
        Select Case s
            Case "CopyR"
                Dim a As New CopyRight
                AddHandler a.ReAction, AddressOf ReAction
                a.ShowDialog()
            Case "Weixin"
                wx.Title = "微信扫一扫，获取软件使用权"
                wx.Type = "LinkId"
                ' wx is reused across commands, so removing the handler before adding it stops
                ' repeated commands from stacking duplicate ReAction calls. RemoveHandler does
                ' nothing if no handler is attached.
                RemoveHandler wx.ReAction, AddressOf ReAction
                AddHandler wx.ReAction, AddressOf ReAction
                wx.ShowDialog()
            Case "Title"
                Dim d As New donate
                AddHandler d.ReAction, AddressOf Da_ReAction
                d.Width = 1000 : d.Height = 600
                d.Title = "版本介绍"
                d.版本 = 版本
                d.Cid = ClientId
                d.VerStr = VerStr
                d.代理 = Comm.ProXy
                d.Type = donate.类型._升级付费
                d.ShowDialog()
            Case "UpLog"
                Dim lo As New UpLog
                lo.ShowDialog()
            Case "UpSoft"
                ' End stops the process right after launching the updater from the application
                ' folder.
                Process.Start(AppDomain.CurrentDomain.BaseDirectory & "upDate.exe")
                End
            Case "Shiyong"
                试用申请 = True
                If uInfo.Bind = False Then
                    wx.Title = "关注公众号，获取软件使用权"
                    wx.Type = "Shiyong"
                    ' Show is non-modal, so this handler returns at once. When the user is already
                    ' bound, 试用服务 runs directly and replaces uInfo.
                    wx.Show()
                Else
                    uInfo = 试用服务(uInfo)
                End If
            Case "uShiyong"
                试用申请 = False
                GetUid(True)
            Case "Donate"
                If uInfo.Bind = False Then
                    wx.Type = "LinkId"
                    RemoveHandler wx.ReAction, AddressOf ReAction
                    AddHandler wx.ReAction, AddressOf ReAction
                    ' 代理请求 is set only after this modal dialog has closed.
                    wx.ShowDialog()
                    代理请求 = True
                Else
                    Dim DON As New donate
                    DON.ProxyId = Comm.ProXy
                    DON.Cid = ClientId
                    DON.ShowDialog()
                End If

        End Select

    End Sub

    Private Sub Da_ReAction()
        GetUid(False)
    End Sub


    Private Sub ReAction(a As String)
        ' "END" terminates the application, "WxClose" only raises the hidewx flag, and any other
        ' value is ignored.
        Select Case a
            Case "END"
                End
            Case "WxClose"
                hidewx = True
        End Select
    End Sub

    Private Sub Getini()
        ' The setting defaults to "False", so the dialog shows when the key is missing. The string
        ' is converted to Boolean for the comparison.
        If CyvoTo.Setting.Read("Base", "ShowMSG", "False") = False Then
            Dim a As New CopyRight
            a.ShowDialog()
        End If
    End Sub


    Private Sub Bgwin_ReBG(bl As List(Of Bgpic))
        Try
            日志.作废(Tlog.类名())
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try
    End Sub

    Private Sub Awin_MoveVal(t As String, xy As Point)
        Try
            ' "TXT" sets a text offset on both 主参数 and 主容器, while "GRID" sets the same LTG point
            ' on 页参 and 主参数. Any other value changes nothing.
            Select Case t
                Case "TXT"
                    主参数.Padding = New Thickness(xy.X, xy.Y, 0, 0)
                    主容器.Weiyi = New Thickness(xy.X, xy.Y, 0, 0)
                    ' Queuing the follow-up on the thread pool lets this handler return without
                    ' waiting for it.
                    ThreadPool.QueueUserWorkItem(Sub() SetWeiyiIdle())
                Case "GRID"
                    主容器.页参.LTG = xy
                    主参数.LTG = xy
                    ThreadPool.QueueUserWorkItem(Sub() ModiLTGIdle())
            End Select
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try
    End Sub


    Private Sub SetWeiyi()

        主容器.ModiWeiyi()
    End Sub

    Private Sub Fwin_ReFont(f As System.Windows.Media.FontFamily)
        ' The parameter object is updated before the panel, and ModiFont then redraws using the
        ' new 字体. Fwin_ReFsize does the same for 字号.
        Try
            主参数.Font = f
            主面板.字体 = f
            主面板.ModiFont()
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try
    End Sub
    Private Sub Fwin_ReFsize(s As Integer)
        Try
            主参数.Fsize = s
            主面板.字号 = s
            主面板.ModiFont()
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try
    End Sub
    Private Sub Sig_ReFoot(a As String)
        Select Case a
            ' "Change" matches but performs no action, so only "ELogo" has an effect.
            Case "Change"
            Case "ELogo"
                主容器.ModiLogo()
        End Select
    End Sub

    Private Sub Win_ReCon(s As String)
        ' 加载 on CardLi is cleared before 内容 is assigned and SetCon is called. PageNum runs after
        ' the content is stored so that it sees the new text.
        Try
            主参数.Content = s
            PageNum("Win_ReCon")
            主面板.CardLi.加载 = False
            主面板.内容 = s
            主面板.SetCon()
        Catch ex As Exception
            ' Errors here go to Tlog.WriteLine as a timestamped, tab-separated line instead of
            ' through Tlog.Msg.
            Tlog.WriteLine(Now & vbTab & "Main_Recon" & vbTab & ex.Message)
        End Try
    End Sub
    Private Sub 输入_ReCon(id As String, s As String)
        Try
            ' The 孔明 event appends s to the title list, and every other event rewrites the content
            ' text. id is a String, so id + 1 converts it to a number: an id of "2" passes 3.
            Select Case 输入.事件
                Case 模板.单元事件.孔明
                    Dim list As List(Of String) = 替换.追加(主参数.Title, id, s)
                    主参数.Title = list
                    主容器.SetTit(list)
                Case Else
                    主参数.Content = 替换.文本更新(主参数.Content, s, id + 1, 3)
                    PageNum("输入_ReCon")
                    主容器.Content = 主参数.Content
                    主容器.SetCon(Tlog.时间类名())
            End Select

        Catch ex As Exception
            Tlog.输出(ex)
        End Try
    End Sub

    Private Sub Sopen()
        Try
            ' Nothing happens without a start path. Otherwise the JSON read from that path is
            ' deserialized into a Page and handed to Index_ReAction.
            If Para.StartPath <> "" Then
                Dim js As New MyJson With {
                    .Obj = 主参数,
                    .Path = Para.StartPath
                }
                Dim 参 As FenmetraPanel.Page = JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(js.ReadJsonD)
                Index_ReAction(参)
            End If
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try

    End Sub

End Class
