Imports CyvoTo

Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase

    ''' <summary>
    ''' Backing field for hidewx. While it is False, SetUid opens the binding dialog for any user
    ''' who is not yet bound.
    ''' </summary>
    Dim _hidewx As Boolean

    ''' <summary>
    ''' A file whose suffix is pyz passes at once. A 品牌标志 template whose 有效期 is later than uInfo.Ux
    ''' is first claimed: its UserId becomes the current user's id and it is written back to f. It
    ''' then passes on a matching UserId, on the fixed admin id, or when the Base/TestUser setting
    ''' is "1". Every other permission kind passes.
    ''' </summary>
    Private Function 唯用户(p As FenmetraPanel.Page, f As String) As Boolean
        If CyvoTo.文件.后缀(f) = 文件.后缀类型.pyz Then Return True
        If p.权限 = FenmetraPanel.模板.模板权限.品牌标志 Then '品牌标志
            If p.有效期 > uInfo.Ux Then
                p.UserId = uInfo.WeixinId
                写入模板(p, f, False, False, True)
            End If
            ' Or does not short-circuit, so the settings read happens even when the first
            ' comparison already succeeds.
            Return (p.UserId = uInfo.WeixinId) Or (uInfo.WeixinId = "o_ExampleAdminOpenId000000000") Or (CyvoTo.Setting.Read("Base", "TestUser", "") = "1")
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Only Vip特供 templates are gated. They are refused for Vtype 0, which SetUid treats as the
    ''' base edition, and any other Vtype passes.
    ''' </summary>
    Private Function 唯VIP(p As FenmetraPanel.Page) As Boolean
        If p.权限 = FenmetraPanel.模板.模板权限.Vip特供 Then
            If uInfo.Vtype = 0 Then Return False
        End If
        Return True
    End Function
    ''' <summary>
    ''' The check fails only for a 推广客户 template with a non-empty 名称. Such a template still passes
    ''' when the user's id equals the expected id, or when 名称 is listed in uInfo.Allow.
    ''' </summary>
    Private Function 唯推广(p As FenmetraPanel.Page) As Boolean
        Dim bu As String = CyvoTo.Setting.Read("Base", "Bulid", "")
        ' The expected id is the template's own UserId when the Base/Bulid setting is empty, and
        ' otherwise the fixed admin literal. IIf evaluates both arms before choosing.
        Return p.权限 <> FenmetraPanel.模板.模板权限.推广客户 OrElse p.名称 = "" OrElse uInfo.WeixinId = IIf(bu = "", p.UserId, "o_ExampleAdminOpenId000000000") OrElse 替换.字串在序列(p.名称, uInfo.Allow)
    End Function

    ''' <summary>
    ''' The BiHuaM0 and MingZiM0 styles are forced to a translucent background first.
    ''' Dispatcher.Invoke then runs Index_ReAction on the UI thread and blocks the caller until it
    ''' returns, so this can be called from a worker thread.
    ''' </summary>
    Private Sub ReTemplate(p As FenmetraPanel.Page, 文件 As String)
        If p.Style = "BiHuaM0" Or p.Style = "MingZiM0" Then p.BeiSe = 颜色.微透笔刷
        Dispatcher.Invoke(New PageHandler(AddressOf Index_ReAction), p)
    End Sub
    ''' <summary>
    ''' Looks up the panel named P1 inside 主容器 on every call. TryCast yields Nothing when no such
    ''' MainPanel exists, for example before the first template has been added through AddGp.
    ''' </summary>
    Private Function 主面板() As Template.MainPanel
        Return TryCast(主容器.FindName("P1"), Template.MainPanel)
    End Function
    ''' <summary>
    ''' Keeps the 新模板 button in step with the picker: the button shows only while Index is hidden.
    ''' Call it after changing Index.Visibility.
    ''' </summary>
    Private Sub 左侧按钮动画()
        If Index.Visibility = Visibility.Visible Then
            新模板.Visibility = Visibility.Collapsed
        Else
            新模板.Visibility = Visibility.Visible
        End If
    End Sub
    ''' <summary>
    ''' Loads page p into the editor. It validates p, makes p the current 主参数, hides the picker and
    ''' builds a fresh MainPanel from 主参数's fields. It then hands the panel to 主容器 and schedules a
    ''' page-count refresh. Any exception is logged through Tlog rather than raised.
    ''' </summary>
    Private Sub Index_ReAction(p As FenmetraPanel.Page)
        Try
        属性全隐(FenmetraPanel.模板.属性类型.未知, "属性类型未知", 0L)
        提示("", 3)
        ' Snum is the divisor in most PageNumSub formulas, so zero or negative values are rejected
        ' here. 属性全隐 and 提示 have already run by this point.
        If p.Snum <= 0 Then
            FenmetraControls.Msg.Warning("当前模板出现未知错误，请联系软件作者解决", 200, Nothing, 14)
            Exit Sub
        End If
        固定总页 = 0
        主参数 = p
        ' Attaches the handler to the page object passed in, so 主参数_返回控件 hears from whichever page
        ' is current.
        AddHandler 主参数.返回控件, AddressOf 主参数_返回控件
        提示("", 3)
        主参数.ChuanTou = p.Ftyp = "RowCp2"
        ' A hidden Index is the "template in use" state that toolbar actions such as Print and
        ' Generate test for.
        Index.Visibility = Visibility.Hidden
        隐藏属性区("")
        左侧按钮动画()
        软件操作技巧.M = 主参数.模组
        软件操作技巧.重载列表()
        提示("", 3)
        ' The command and card handlers are attached before any property is set, so events raised
        ' during setup reach this window.
        Dim rs As New Template.MainPanel
        rs.用户 = uInfo.WeixinId
        AddHandler rs.返回指令, AddressOf 主容器_返回指令
        AddHandler rs.Recard, AddressOf Panel_Recard
            rs.名称 = 主参数.名称
            rs.操作 = 主参数.操作
        rs.特殊格.Clear()
        rs.单元尺寸 = New Size(主参数.Csize.Width, 主参数.Csize.Height)
            rs.ChaiBI = True
            rs.版本 = Comm.Ver
            rs.分页 = 主参数.Fenye
            rs.事件 = 主参数.事件
            rs.元素 = 主参数.元素
            rs.内行 = 主参数.内行
            rs.内列 = 主参数.内列
            rs.外列 = 主参数.外列
            rs.外行 = 主参数.外行
            rs.长度 = 主参数.长度
            rs.补位 = 主参数.补位
            rs.矢量 = 主参数.矢量区
            rs.Sty = 主参数.Style
            rs.Psize = 主参数.Psize
            rs.Page = 主参数.Paper
            rs.sNum = 主参数.Snum
            rs.Fx = 主参数.Pfx
            rs.锁定 = 主参数.Sli
            rs.可调 = 主参数.Eli
            rs.XYnum = 主参数.XYN
            rs.行列 = 主参数.ARC
            rs.底格 = 主参数.Dige
            rs.表格偏移 = 主参数.LTG
            rs.书写 = 主参数.Shuxie
            rs.字体 = 主参数.Font
            rs.Weiyi = 主参数.Padding
            提示("", 3)
            主参数.标注入模组()
            主参数.Cli.加载 = False
            rs.模组 = 主参数.模组
            rs.CardLi = 主参数.Cli
            ' An empty Type is passed to the panel as "Auto".
            rs.Ptype = IIf(主参数.Type = "", "Auto", 主参数.Type)

            rs.标题 = 主参数.Title
            rs.重复 = 主参数.重复
            ' An empty Content is replaced by a single space.
            rs.内容 = IIf(主参数.Content = "", " ", 主参数.Content)
            rs.笔划 = 主参数.Bihua
            rs.叠加 = 主参数.叠加
            rs.TeShuGe = 主参数.TeShuGe
            rs.特殊格 = 主参数.特殊格
            rs.菜单 = 主参数.菜单
            rs.部首 = 主参数.部首
            rs.字条 = 主参数.生字条
            rs.组合 = 主参数.Zuhe
            rs.字样 = FenmetraPanel.模板.字样转换(主参数.Ziyang)
            rs.字号 = 主参数.Fsize
            rs.外框 = 主参数.外框
            rs.框距 = 主参数.KuangJu
            rs.框透 = 主参数.Gop
            rs.Otype = 主参数.Ftyp
            rs.底格透明 = 主参数.Dop
            rs.文字透明 = 主参数.Wop
            rs.间距 = 主参数.JianJu
            rs.行距 = 主参数.行距
            rs.组距 = 主参数.Zuju
            rs.整体背景 = 主参数.整体背景
            rs.背景色 = 主参数.BeiSe
            rs.背景透明 = 主参数.Bop
            rs.ChuanTou = 主参数.ChuanTou
        rs.基组 = 主参数.基组
        提示("", 3)
        翻页器.当前页 = 1
        rs.TColor = 主参数.Tcolor
        rs.DgColor = 主参数.Dcolor
        rs.Gcolor = 主参数.Gcolor
        rs.元素 = 主参数.元素
        rs.Lcolor = 主参数.Lcolor
        rs.背色形式 = 主参数.背色形式
        rs.边框透明 = 主参数.Gop
        rs.Bcolor = 主参数.Bcolor
        rs.内框 = 主参数.内框
        rs.跨行 = 主参数.跨行
        ' ModiAll and ModiEli apply the properties assigned above. They come after every
        ' assignment, so anything set later would not take effect until the next apply.
        rs.ModiAll()
        rs.ModiEli("Index_ReAction", True)
        主容器.页参.Tool = 主参数.Tool
        主容器.Page = 主参数.Paper
        主容器.Ptyp = 主参数.Type
        主容器.AddGp(rs, 1)
        提示("", 3)
        提示("", 3)
        ' The page count is worked out asynchronously, so 翻页器.总页数 is not final when this method
        ' returns.
        PageNum("Index_ReAction")
        Setting()
        Catch ex As Exception
            Tlog.写日志(ex)
        End Try
    System.Diagnostics.Trace.WriteLine("Index.Visibility============" & Index.Visibility.ToString )
    End Sub
    ''' <summary>
    ''' Pushes the loaded paper size and orientation into their pickers as defaults, passes the
    ''' edition to the pickers, and resets zoom to 100 percent.
    ''' </summary>
    Private Sub Setting()
        纸张.默认 = 主参数.Paper
        纸张.Vip = 版本
        方向.默认 = 主参数.Pfx
        方向.Vip = 版本
        笔画.版本 = 版本
        ' If the value actually changes, this raises VWPC_ValueChanged, which rescales the view.
        VWPC.Value = 100
    End Sub
    ''' <summary>
    ''' Packs the hint into an operation record and runs PN.执行 on a new thread after the 延时 delay.
    ''' PN_可否执行 receives the outcome and forwards its 数据 argument to PageNumSub.
    ''' </summary>
    Private Sub PageNum(提示 As String)
        Dim c As New FenmetraPanel.全局.操作记录
        c.操作 = "PageNum"
        c.编号 = 1001010
        c.数据 = 提示
        PN.CZ = c
        PN.延时 = 延时
        Call New System.Threading.Thread(AddressOf PN.执行).Start()
    End Sub
    ''' <summary>
    ''' Called from the worker thread. Only a positive answer proceeds, and Invoke moves PageNumSub
    ''' onto the UI thread.
    ''' </summary>
    Private Sub PN_可否执行(ByVal 可以 As Boolean, 数据 As String, ByVal 目标 As FenmetraPanel.模板.操作对象)
        If 可以 Then
            Dispatcher.Invoke(New RunHandler(AddressOf PageNumSub), 数据)
        End If
    End Sub
    ''' <summary>
    ''' Sets the page total by layout Type. A positive 固定总页 overrides every rule and skips LoadDiv.
    ''' Each ratio is rounded up: 2.25 becomes 3.
    ''' </summary>
    Private Sub PageNumSub(提示 As String)
        Try
            If 固定总页 > 0 Then
                主容器.Pnum = 固定总页
                翻页器.总页数 = 固定总页
            Else
                Select Case 主参数.Type
                    Case "Drag"
                        翻页器.总页数 = DragPc
                        翻页器.当前页 = DragPn
                        主容器.Pnum = Pnum
                    Case "PinYin"
                        主容器.Content = 主参数.Content
                        ' PinYin counts characters per Snum, and the CiZu style counts
                        ' space-separated words instead. With 25 characters and Snum 10, ert is
                        ' 2.5, which gives 3 pages.
                        Dim ert As Double = Len(主参数.Content) / 主参数.Snum
                        Select Case 主参数.Style
                            Case "ZiMu"
                                ert = Len(主参数.Content) / 主参数.Snum
                            Case "CiZu"
                                ert = Split(主参数.Content, " ").Length / 主参数.Snum
                        End Select
                        Pnum = Int(ert) + IIf(ert - Int(ert) > 0, 1, 0)
                        主容器.Pnum = Pnum
                        翻页器.总页数 = Pnum
                    Case "HanYin"
                        Dim ert As Double
                        主容器.Content = 主参数.Content
                        ert = Len(主参数.Content) / 主参数.Snum
                        ' HanYin uses 重复 to pick the divisor. 2 and 4 divide by the XYN grid
                        ' cells, and 5 divides by XYN rows, halved unless Ftyp is 1H, 1K or 1HK. 1
                        ' gives one page per character, and any other value keeps Content / Snum.
                        Select Case 主参数.重复
                            Case 2
                                ert = Len(主参数.Content) / (主参数.XYN.Width * 主参数.XYN.Height)
                            Case 5
                                Select Case 主参数.Ftyp
                                    Case "1H", "1K", "1HK"
                                        ert = Len(主参数.Content) / 主参数.XYN.Height
                                    Case Else
                                        ert = Len(主参数.Content) / 主参数.XYN.Height / 2
                                End Select
                            Case 1
                                ert = Len(主参数.Content)
                            Case 4
                                ert = Len(主参数.Content) / (主参数.XYN.Width * 主参数.XYN.Height)
                        End Select
                        Pnum = Int(ert) + IIf(ert - Int(ert) > 0, 1, 0)
                        主容器.Pnum = Pnum
                        翻页器.总页数 = Pnum
                    ' Div takes the stored 总页, floored at 1.
                    Case "Div"
                        翻页器.总页数 = IIf(主参数.总页 < 1, 1, 主参数.总页)
                        Pnum = 翻页器.总页数
                        主容器.Pnum = Pnum
                    ' SW changes nothing here. The previous Pnum still flows into 主面板().总页数 below.
                    Case "SW"

                    Case Else
                        Select Case 主参数.Fenye
                            Case FenmetraPanel.模板.分页类型.默认不分
                                ' One page per space-separated piece: "a b c" holds 2 spaces and
                                ' gives 3 pages.
                                Pnum = 替换.字出现次数(主参数.Content, " ") + 1
                                主容器.Pnum = Pnum
                                翻页器.总页数 = Pnum
                            Case FenmetraPanel.模板.分页类型.字号设定
                                ' Here the pieces are grouped Snum per page: 7 pieces with Snum 3
                                ' give 3 pages.
                                Dim NN As Integer = 替换.字出现次数(主参数.Content, " ") + 1
                                主容器.Pnum = Math.Ceiling(NN / 主参数.Snum)
                                翻页器.总页数 = Math.Ceiling(NN / 主参数.Snum)
                            Case Else
                                Dim N As Integer = 主参数.Snum
                                If 主参数.Type = "Wrap" Then
                                    Select Case 主参数.Style
                                        Case "Cp_002"
                                            主参数.外行 = 主参数.XYN.Height
                                            主参数.外列 = 主参数.XYN.Width
                                            ' Wrap layouts in style Cp_002 first copy the XYN grid
                                            ' into 外行 and 外列. They then count two grids of
                                            ' characters per page.
                                            N = 主参数.外行 * 主参数.外列 * 2
                                    End Select
                                End If

                                主容器.Content = 主参数.Content
                                Dim ert As Double = Len(主参数.Content) / N
                                Try
                                    ' Taking the maximum with the highest page used by the panel
                                    ' and by the module keeps content on later pages reachable. On
                                    ' any exception, such as a missing panel, the character-based
                                    ' ratio stands.
                                    ert = Math.Max(Math.Max(ert, 主面板().最大页), 主参数.模组.最大页)
                                Catch ex As Exception

                                End Try
                                Pnum = Int(ert) + IIf(ert - Int(ert) > 0, 1, 0)
                                ' After a delete the total is at most one less than the current
                                ' count and never below 1. Computed 5 with a current count of 4
                                ' gives 3.
                                If 提示 = "DelPage" Then
                                    Pnum = Math.Max(1, Math.Min(Pnum, 主容器.Pnum - 1))
                                End If
                                System.Diagnostics.Trace.WriteLine("提示=============" & 提示 & ">>>> " & 主参数.XYN.ToString & ">>>Math.Max(Math.Max(" & Len(主参数.Content) & "/" & N & ", " & 主面板()?.最大页 & ")," & 主参数.模组?.最大页 & ")>>>>" & Pnum)
                                主容器.Pnum = Pnum
                                翻页器.总页数 = Pnum
                        End Select
                End Select
                主面板().总页数 = Pnum
                主面板().LoadDiv("PageNum")
            End If
        Catch ex As Exception
            ' Errors only reach the trace output. The page counter keeps whatever was already
            ' assigned.
            Trace.WriteLine(ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' End stops the whole process when the main window closes, including any background threads.
    ''' </summary>
    Private Sub MainWindow_Closed(sender As Object, e As EventArgs) Handles Me.Closed
        End
    End Sub
    ''' <summary>
    ''' Starts the Online loop on a pool thread. Each ReB tick calls PostOnline.
    ''' </summary>
    Private Sub WhileOn()
        Try
            AddHandler Online.ReB, AddressOf Online_ReB
            System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf Online.持续))
        Catch ex As Exception
        End Try
    End Sub
    Private Sub Online_ReB(i As Integer)
        PostOnline()
    End Sub
    ''' <summary>
    ''' Each call uses a new Api object carrying the client id and the window's start time, and runs
    ''' its 运行 on a pool thread.
    ''' </summary>
    Private Sub PostOnline(Optional S As Boolean = False)
        Dim Ap As New ZitieControl.Api
        Ap.Cid = ClientId
        Ap.Start = 开始时间
        System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf Ap.运行))
    End Sub
    ''' <summary>
    ''' Same pattern as WhileOn: each Sleep tick calls GetUid. SetUid ends the loop by clearing
    ''' Sleep.运行.
    ''' </summary>
    Private Sub WhileUid()
        Try
            AddHandler Sleep.ReB, AddressOf Sleep_ReB
            System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf Sleep.持续))
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖")
        End Try
    End Sub
    ''' <summary>
    ''' Any failure reading TestKey yields an empty string.
    ''' </summary>
    Private Function TestId() As String
        Dim tet As String = ""
        Try
            tet = Fenmetra.Utility.Statistics.TestKey
        Catch ex As Exception

        End Try
        Return tet
    End Function
    ''' <summary>
    ''' Runs Api.校验 on a pool thread. A_ReLock reacts to the result.
    ''' </summary>
    Private Sub GetLock()
        Dim Ap As New ZitieControl.Api
        Ap.Cid = ClientId
        Ap.Test = TestId()
        AddHandler Ap.ReLock, AddressOf A_ReLock
        System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf Ap.校验))
    End Sub
    ''' <summary>
    ''' A False result terminates the application from whichever thread raises ReLock.
    ''' </summary>
    Private Sub A_ReLock(b As Boolean)
        If b = False Then End
    End Sub
    Private Sub GetUid(Optional S As Boolean = False)
        Dim Ap As New ZitieControl.Api
        Ap.Cid = ClientId
        Ap.Test = TestId()
        ' SY is "-1" when S is set, otherwise "1" if a trial was requested and "0" if not.
        Ap.SY = IIf(S, "-1", IIf(试用申请 = False, "0", "1"))
        AddHandler Ap.ReUid, AddressOf A_ReUid
        System.Threading.ThreadPool.QueueUserWorkItem(New System.Threading.WaitCallback(AddressOf Ap.授权))
    End Sub
    Private Sub A_ReUid(s As CyvoTo.User)
        ' Invoke blocks the pool thread until SetUid has finished on the UI thread.
        Dispatcher.Invoke(New StrHandler(AddressOf SetUid), s)
    End Sub
    Public Property hidewx As Boolean
        Get
            Return _hidewx
        End Get
        Set
            _hidewx = Value
        End Set
    End Property
    ''' <summary>
    ''' Applies the user record to the window: binding state, edition title and version, update
    ''' indicators, and the panel's user. An exception skips the rest without a message, and earlier
    ''' assignments stay in place.
    ''' </summary>
    Private Sub SetUid(s As CyvoTo.User)
        Try

            uInfo = s
            ' For a bound user, the binding dialog is hidden. A pending 代理请求 opens one donate
            ' dialog, and the flag is cleared first so it opens once.
            If uInfo.Bind Then
                BindBtn.Visibility = Visibility.Hidden
                wx.Bind = True
                Try
                    wx.Hide()
                    If 代理请求 Then
                        代理请求 = False
                        Dim mmm As New ZitieControl.donate() With {.ProxyId = Comm.ProXy, .Cid = Comm.ClientId}
                        mmm.ShowDialog()
                    End If
                Catch ex As Exception
                    Trace.WriteLine(ex.ToString)
                End Try
            Else
                ' For an unbound user, the binding dialog reopens on every SetUid call unless
                ' hidewx is set. Removing before adding keeps a single ReAction subscription.
                If hidewx = False Then
                    wx.Type = "LinkId"
                    RemoveHandler wx.ReAction, AddressOf ReAction
                    AddHandler wx.ReAction, AddressOf ReAction
                    wx.ShowDialog()
                End If
            End If
            VipBtn.Visibility = IIf(Comm.uInfo.Vtype = 0, Visibility.Visible, Visibility.Collapsed)
            ' CByte throws for values outside 0 to 255, and that lands in the outer Catch. Vtype
            ' 3, or any value above 5, matches no case and keeps the previous title and version.
            ' Case 4 closes the donate windows kept in Datmp and stops the polling loop.
            Select Case CByte(Comm.uInfo.Vtype)
                Case 0
                    Shiyong = False
                    Title = "易字帖.基础版"
                    版本 = 0
                    VerStr = "B"
                    Comm.Ver = 0
                Case 1
                    Shiyong = False
                    Title = "易字帖.家庭版（终身）"
                    版本 = 1
                    VerStr = "F"
                    Comm.Ver = 1
                Case 2
                    Shiyong = False
                    Title = "易字帖.专业版" & uInfo.Other
                    版本 = 2
                    VerStr = "V"
                    Comm.Ver = 2
                Case 4
                    Shiyong = False
                    Title = "易字帖.专业版（试用" & uInfo.Other & "）"
                    版本 = 2
                    VerStr = "S"
                    Comm.Ver = 2
                    Datmp.ForEach(Sub(x)
                                      x.Close()
                                  End Sub)
                    Sleep.运行 = False
                Case 5
                    Shiyong = False
                    Title = "易字帖.内测版"
                    版本 = 2
                    VerStr = "T"
                    Comm.Ver = 2
            End Select
            Dim NewV As Integer = s.MyVer
            Dim NewP As String = s.PubVer
            ' The versions are compared as integers: the local MyVer against the server's MyVer.
            If MyVer >= NewV Then
                VerIco.Foreground = 颜色.笔刷(颜色.中国.灰色)
                NewVer.Foreground = 颜色.笔刷(颜色.中国.灰色)
                NewVer.Text = "当前已经是最先版本,无需升级"
                UpBtn.Visibility = Visibility.Collapsed
                Up_Log.Visibility = Visibility.Collapsed
                UPIco.Visibility = Visibility.Collapsed
            Else
                VerIco.Foreground = 颜色.笔刷(颜色.中国.橙黄)
                NewVer.Text = "新版本：" & VerStr & NewP & "发布,，是否升级？"
                UpBtn.Visibility = Visibility.Visible
                Up_Log.Visibility = Visibility.Visible
                UPIco.Visibility = Visibility.Visible
            End If
            NowVer.Text = "版本：" & VerStr & PubVer
            主容器.uInfo = s
            主容器.版本 = 版本
            userID = uInfo.SoftId
        ' And evaluates both sides. Polling stops once the user is both paid and bound.
        If uInfo.Vtype <> 0 And uInfo.Bind Then
            Sleep.运行 = False
        End If
            Dim pubId As String = CyvoTo.Setting.Read("Base", "Bulid", "")
            ' The admin id is the fixed literal followed by the Base/Bulid setting.
            Dim aaa As String = "o_ExampleAdminOpenId000000000" & pubId
            If uInfo.WeixinId = aaa Then
                InPage.Admin = True
            End If
        If pubId = "FenmetraDebug" Then
            FenmetraControls.日志.WriteLine(Newtonsoft.Json.JsonConvert.SerializeObject(s))
        End If
            ' An empty server message falls back to PubMsg.
            If uInfo.Msg = "" Then
                活动公告(PubMsg)
            Else
                活动公告(uInfo.Msg)
            End If
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' GetUid requests fresh authorization asynchronously, so its result reaches SetUid later. The
    ''' branches below use the s passed in. A trial dialog is kept in Datmp so SetUid can close it.
    ''' s is returned unchanged.
    ''' </summary>
    Private Function 试用服务(s As CyvoTo.User) As CyvoTo.User
        GetUid()
        If s.ST <= 0 Then
            Sleep.暂停 = True
            FenmetraControls.Msg.询问("感谢您的厚爱与支持，系统已经随机自动赠送您一天的机构版VIP试用权，试用结束可以继续免费申请试用", 200, Nothing, 14)
            Shi = "取消试用"
        ElseIf s.Vtype = 0 Or s.Vtype = 1 Then
            If FenmetraControls.Msg.询问("您的机构版试用已过期，是否继续申请机构版软件试用", 200, Nothing, 14) Then
                Dim oo As New ZitieControl.donate
                Datmp.Add(oo)
                oo.Width = 1000
                oo.Height = 600
                oo.Title = "机构版VIP试用申请"
                oo.Fid = s.WeixinId
                oo.Type = ZitieControl.donate.类型.机构版
                oo.ShowDialog()

            End If
        End If
        Return s
    End Function

    Private Sub Sleep_ReB(i As Integer)
        GetUid()
    End Sub

    ''' <summary>
    ''' Rescaling is queued on a pool thread through SetViewSizeIdle instead of running inside the
    ''' slider event.
    ''' </summary>
    Private Sub VWPC_ValueChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Double))
        System.Threading.ThreadPool.QueueUserWorkItem(Sub() SetViewSizeIdle())
    End Sub
    ''' <summary>
    ''' The slider value is a percentage: 150 becomes scale 1.5, anchored at the top-left corner.
    ''' </summary>
    Private Sub SetViewSize()
        主容器.ModiView(VWPC.Value / 100, New Point(0, 0))
    End Sub
End Class
