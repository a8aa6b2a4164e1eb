Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports CyvoTo.数据
Imports CyvoTo.文件
Imports FenmetraPanel.模板
Imports CyvoTo.协议
Imports Newtonsoft.Json
Imports CyvoTo.EXIF
Imports ZitieControl

Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase

#Region "复用功能区-不可单独调用"

#Region "窗体"
#End Region

#Region "变量"
#End Region

    ''' <summary>
    ''' Dispatches one menu command string. "定制" is the only command that runs while the template
    ''' list Index is visible; every other command is refused with a warning until a template is
    ''' chosen. The outer Try has an empty Catch, so an exception from any case ends the command
    ''' without any message.
    ''' </summary>
    Private Sub ReSelect(s As String)
        Try

            Select Case s
                Case "定制"
                    InPage_ReMore("")
                    Return
                Case Else
                    If Me.Index.Visibility = Visibility.Visible Then
                        FenmetraControls.MessageBoxY.Warning("请先选择模板，然后进行设置")
                        Return
                    End If
            End Select

            Select Case s
                ' "Enable" and any unlisted string fall through and do nothing.
                Case "Enable"
                Case "A3", "A4", "A5", "B5", "8K", "16K"
                    Me.主参数.Paper = s
                    ' The page rebuild is queued to the thread pool, so the menu handler returns
                    ' before the page is redrawn.
                    ThreadPool.QueueUserWorkItem(Sub() Me.SetPageIdle())
                Case "自定义"
                    Me.纸设.ShowDialog()
                Case "横向", "纵向"
                    Me.主参数.Pfx = s
                    ThreadPool.QueueUserWorkItem(Sub() Me.SetPageIdle())
                Case "硬笔", "软笔", "毛笔"
                    Me.主参数.Tool = s
                    ' A tool change only needs the container's tool rebuild, not the page or font
                    ' refresh.
                    Me.SetTool()
                Case "楷书", "行书", "行楷书", "隶书", "笔画", "控笔", "手写"
                    Me.主参数.Shuti = s
                    Me.主参数.Font = 名称转字体(主参数.Shuti)
                    ' The nested IIf maps the style name to a content kind: "控笔", "笔画" and "手写"
                    ' map to their own kinds, and every other style maps to 字帖.
                    Me.主参数.元素 = IIf(s = "控笔", 内容类型.控笔, IIf(s = "笔画", 内容类型.笔画, IIf(s = "手写", 内容类型.手写, 内容类型.字帖)))
                    Me.SetFont()
                Case "加载"
                    '点击加载需要重新获取字体而不是从主参数里面搞
                    Try
                        Dim font As String = New CyvoTo.Ford().GetAs(AppDomain.CurrentDomain.BaseDirectory & "Fonts", "字体文件(*.ttf, *.otf)|*.ttf;*.otf")
                        ' An empty path from GetAs stops here, leaving the current font unchanged.
                        If font = "" Then Return
                        Dim myFonts = System.Windows.Media.Fonts.GetFontFamilies(font)   '调取ttf
                        ' A file that yields no family throws here, and the warning below says so.
                        Dim f = myFonts.ElementAt(0)
                        Me.主参数.Font = f
                        ' Here s is always "加载", so no branch matches and 元素 is always set to
                        ' 内容类型.字帖.
                        Me.主参数.元素 = IIf(s = "控笔", 内容类型.控笔, IIf(s = "笔画", 内容类型.笔画, IIf(s = "手写", 内容类型.手写, 内容类型.字帖)))
                        Me.SetFont()
                    Catch ex As Exception
                        FenmetraControls.Msg.Warning("该字体文件无效，请重新选择")
                    End Try
                Case "载入"
                    Try
                        Dim dige As String = New CyvoTo.Ford() _
                            .GetAs(AppDomain.CurrentDomain.BaseDirectory & "底格",
                            "底格文件 (*.png,*.jpg,*.jpeg)|*.png;*.jpg;*.jpeg")
                        If dige <> "" Then
                            Dim d As String = ""
                            ' Only JPG and PNG files are read; any other extension returns without
                            ' changing the grid.
                            Select Case 后缀(dige)
                                Case CyvoTo.文件.后缀类型.Jpg
                                    d = CyvoTo.EXIF.Img.extractComment(dige)
                                Case CyvoTo.文件.后缀类型.Png
                                    d = CyvoTo.EXIF.Img.读PNG(dige)
                                Case Else
                                    Return
                            End Select

                            ' The text read from the image is hex-decoded and decrypted, and the
                            ' result becomes the grid value.
                            d = New CyvoTo.MyDes().decrypt(d, CyvoTo.MyDes.编码类型.Hex)
                            Try
                                ' An exact match on this value is refused with a warning; any
                                ' other decrypted text is applied as the grid.
                                If d = "GeYIZITIE" Then
                                    FenmetraControls.Msg.Warning("此底格为用户专属定制，仅定制者有权使用")
                                Else
                                    Me.主参数.Dige = d
                                    Me.SetDige()
                                End If
                            Catch ex As Exception
                                MsgBox("此底格已经失效,请联系软件作者解决")
                            End Try
                        End If
                    Catch ex As Exception
                        FenmetraControls.Msg.Warning("该底格文件无效或已经失效，请重新选择")
                    End Try
                Case "黄金格", "八卦格", "回字格", "米字格", "田字格", "方格", "线格"
                    ' Preset grid names are stored as they are and applied through the same
                    ' SetDige path as loaded grids.
                    Me.主参数.Dige = s
                    Me.SetDige()
                Case "更多"
                    Me.DgSel.编号 = -2
                    Me.DgSel.版本 = Me.版本
                    Me.DgSel.ShowDialog()
                Case "设计"
                    ''底格设计器
                    Me.底设.发起 = 底格设计器.请求方.共享例
                    Me.底设.ShowDialog()
                Case "横向书写", "纵向书写", "纵向书写左起"
                    Me.主参数.Shuxie = s
                    Me.SetShuxie()
                Case "实心字", "空心字", "解析字"
                    ' The glyph style is applied through SetFont, which converts it with 字样转换.
                    Me.主参数.Ziyang = s
                    Me.SetFont()
                Case "弹出文字编辑窗口"
                Case "弹出背景编辑窗口"
                Case "背景图", "前景图"   '只是插入函数，所以不用执行setioc
                    ' In "Div" layout the picture is not inserted; every other style adds a
                    ' picture control.
                    Select Case Me.主参数.Style
                        Case "Div"
                            FenmetraControls.Msg.Warning("自由排版可直接使用画图功能,无需使用此背景图和前景图功能")
                        Case Else
                            ' Every inserted picture goes into the fixed group 99, and 新行号
                            ' supplies a row number within that group on the current page.
                            Dim 组号 As Long = 99

                            Dim 行号 As Long = 新行号(Me.主参数.模组.控件库, Me.翻页器.当前页, 组号)

                            Dim pct As New 图片() With {
                                    .页码 = Me.翻页器.当前页,
                                    .组号 = 组号,
                                    .行号 = 行号,
                                    .坐标 = New Point(0, 0)
                                }
                            ' The id is composed from page, group and row, with 0 as the last
                            ' part.
                            pct.编号 = New 编号(Me.翻页器.当前页, 组号, 行号, 0).合成
                            pct.图源 = AppDomain.CurrentDomain.BaseDirectory & "img\LoadPicOld.jpg"
                            pct.区域 = New Rect() With {
                                    .X = 0,
                                    .Y = 0,
                                    .Width = 200,
                                    .Height = 150
                                }

                            ' 背景 is True only for "背景图", so "前景图" gives a foreground picture.
                            pct.背景 = s = "背景图"
                            pct.尺寸 = New Size(CyvoTo.文件.图片(pct.图源).Width, CyvoTo.文件.图片(pct.图源).Height)
                            ' This replaces the (0,0) position set above: row 3 gives (60,60), so
                            ' each new picture is offset diagonally from the previous one.
                            pct.坐标 = New Point(行号 * 20, 行号 * 20)

                            Dim 新控件 As New FenmetraPanel.模板.控件 With {
                                    .编号 = pct.编号,
                                    .类型 = 控件类型.图片,
                                    .数据 = JsonConvert.SerializeObject(pct)
                                }
                            ' The control is added to the parameter model first, and the panel is
                            ' given that same 模组 before 追加控件 draws the new control.
                            Me.主参数.模组.控件库.Add(新控件)
                            Me.主面板.模组 = Me.主参数.模组
                            Me.主面板.追加控件(新控件)
                    End Select
                Case "弹出注脚设置窗口"
                    FenmetraControls.Msg.Warning("注脚功能已经取消,你可以在页面上点击鼠标右键,弹出菜单项,体验更完善的注脚功能")
                Case "添加文字格"
                    Me.主面板.画板(模块指令.文字格)
                Case "添加文本"
                    Me.主面板.画板(模块指令.文本)
                Case "添加图片"
                    Me.主面板.画板(模块指令.图片)
                Case "添加矢量图"
                    Me.主面板.画板(模块指令.矢量)
                Case "添加笔顺格"
                    Me.主面板.画板(模块指令.笔顺格)
                Case "添加矩形"
                    Me.主面板.画板(模块指令.矩形)
                Case "添加图形"
                    Me.主面板.画板(模块指令.图形)
                Case "加载模块"
                    Try
                        Dim mop = Me.InPage.加载模块("Lib\模组库")
                        ' An empty 地址 means no module was chosen, so MoP and the draw command are
                        ' left alone.
                        If mop.地址 <> "" Then
                            Me.主容器.MoP = mop
                            Me.主面板.画板(模块指令.模块)
                        End If
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    End Try
                Case "设计模块"
                    Try
                        ' The designer opens with Show, so the menu returns while it is still
                        ' open.
                        Dim 设计器 As New 模块设计器() With {
                                .版本 = Me.版本
                            }
                        设计器.Show()
                    Catch ex As Exception
                        Trace.WriteLine(ex.ToString)
                    End Try
                Case Else
            End Select
        Catch ex As Exception
        End Try
    End Sub

#Region "模块-印刷"

    ''' <summary>
    ''' Sets the loading text, then lets pending UI work run through DoEvents(True).
    ''' </summary>
    Private Sub Doevent()
        Dim t As New FenmetraPanel.DoEvents
        PageLi_ReAction("ShowLoading", "页面生成中，请稍后……")
        t.DoEvents(True)
    End Sub

    ''' <summary>
    ''' Copies paper, orientation and tool to the panel and resets VWPC to 100 before ModiPage
    ''' rebuilds the page. Failures are only logged.
    ''' </summary>
    Private Sub SetPage()
        Try
            Me.主面板.Page = Me.主参数.Paper
            Me.主面板.Fx = 主参数.Pfx
            Me.主面板.Tool = 主参数.Tool
            Me.VWPC.Value = 100
            Trace.WriteLine("SetPage====" & 主参数.Paper)
            Me.主面板.ModiPage()
        Catch ex As Exception
            CyvoTo.Tlog.输出(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The container gets the new tool first, and XYN and Csize are then read back from it before
    ''' ModiTool runs.
    ''' </summary>
    Private Sub SetTool()
        Me.主容器.页参.Tool = 主参数.Tool
        主参数.XYN = Me.主容器.XYNUM
        主参数.Csize = Me.主容器.页参.Csize
        Me.主容器.ModiTool()
        PageNum("SetTool")
    End Sub

    ''' <summary>
    ''' PageNum runs first, then every font-related setting is copied to the panel so one ModiBox
    ''' call redraws with all of them.
    ''' </summary>
    Private Sub SetFont()
        PageNum("SetFont")
        Me.主面板.Tool = 主参数.Tool
        Me.主面板.书写 = 主参数.Shuxie
        Me.主面板.字号 = 主参数.Fsize
        Me.主面板.元素 = 主参数.元素
        Me.主面板.字样 = 字样转换(主参数.Ziyang)
        Me.主面板.底格 = 主参数.Dige
        Me.主面板.字体 = 主参数.Font
        Me.主面板.ModiBox()
    End Sub

    ''' <summary>
    ''' 强刷 defaults to False and is passed on to ModiDige.
    ''' </summary>
    Private Sub SetDige(Optional 强刷 As Boolean = False)
        Me.主容器.Dige = 主参数.Dige

        Me.主容器.ModiDige(强刷)
        PageNum("SetDige")
    End Sub

    ''' <summary>
    ''' Upserts special grid entries in 主参数.特殊格. -1 targets every id in 选中组. An id whose row part is
    ''' 0 expands to rows 1 to 总数, and any other id targets one cell. An existing entry only gets
    ''' its 格子 changed; a missing one is created with defaults and opacity 50.
    ''' </summary>
    Private Sub 特殊底格(编号 As Long, 底格 As String, Optional 总数 As Integer = 0)
        If 编号 = -1 Then
            选中组.编号.ForEach(Sub(s)
                                    Dim g As 特格 = 主参数.特殊格.Find(Function(x) x.编号 = s)
                                    If g IsNot Nothing Then
                                        g.格子 = 底格
                                    Else
                                        g = New 特格 With {
                                            .格子 = 底格,
                                            .编号 = s,
                                            .字样 = 字样转换(主参数.Ziyang),
                                            .事件 = 主参数.事件,
                                            .字体 = 字库.默认字体,
                                            .字号 = 主参数.Fsize,
                                            .字色 = CyvoTo.颜色.描红笔刷,
                                            .字透 = 50
                                        }
                                        主参数.特殊格.Add(g)
                                    End If
                                End Sub)
        Else
            Dim n As New CyvoTo.数据.编号()
            n.分解(编号)
            If n.行 = 0 Then
                ' With 行=0 and 总数=3, ids are composed for rows 1, 2 and 3. With the default 总数 of
                ' 0 the loop adds nothing, but the panel is still refreshed below.
                For i = 1 To 总数
                    n.行 = i
                    编号 = n.合成
                    Dim f As 特格 = 主参数.特殊格.Find(Function(x) x.编号 = 编号)
                    If f IsNot Nothing Then
                        f.格子 = 底格
                    Else
                        f = New 特格 With {
                            .格子 = 底格,
                            .编号 = 编号,
                            .字样 = 字样转换(主参数.Ziyang),
                            .事件 = 主参数.事件,
                            .字体 = 字库.默认字体,
                            .字号 = 主参数.Fsize,
                            .字色 = CyvoTo.颜色.描红笔刷,
                            .字透 = 50
                        }
                        主参数.特殊格.Add(f)
                    End If
                Next

            Else
                Dim m As 特格 = 主参数.特殊格.Find(Function(x) x.编号 = 编号)
                If m IsNot Nothing Then
                    m.格子 = 底格
                Else
                    m = New 特格 With {
                        .格子 = 底格,
                        .编号 = 编号,
                        .字样 = 字样转换(主参数.Ziyang),
                        .事件 = 主参数.事件,
                        .字体 = 字库.默认字体,
                        .字号 = 主参数.Fsize,
                        .字色 = CyvoTo.颜色.描红笔刷,
                        .字透 = 50
                    }
                    主参数.特殊格.Add(m)
                End If
            End If
        End If

        ' The panel receives the same list object before the grid redraw.
        Me.主面板.特殊格 = Me.主参数.特殊格
        '底格不带Ⅰ；不会中断描红
        Me.主面板.ModiDige(False)
    End Sub

    Private Sub SetShuxie() '横竖书写
        Me.主面板.书写 = 主参数.Shuxie
        Me.主面板.ModiShuxie()
    End Sub

    ''' <summary>
    ''' n is 1-based: the pager and 模组.页码 get n, and ModiCon gets n-1. Selection and property panels
    ''' are then cleared, and any exception is swallowed.
    ''' </summary>
    Private Sub GotoPage(n As Integer)
        Try
            Me.翻页器.当前页 = n
            ''  1.更新主参数页码，并且将当前页数赋值
            主参数.模组.页码 = n
            Me.主面板.ModiCon(n - 1)
            选中组.清理()
            Me.主面板.取消多选()
            属性全隐(属性类型.组, "", 0)
        Catch ex As Exception
        End Try
    End Sub

#End Region

#Region "模块-打印"

    Private Sub PageLi_ReAction(ByVal Act As String, ByVal Msg As String)
        Select Case Act
            Case "ShowLoading"
                ' Invoke runs WaitShow on the window thread and waits for it, so this can be
                ' called from pool threads.
                Me.Dispatcher.Invoke(New WaitHandler(AddressOf WaitShow), True, Msg)
            Case "HideLoading"
                Me.Dispatcher.Invoke(New WaitHandler(AddressOf WaitShow), False, Msg)
            Case "ShowDo"
                Dim donateX As New donate()
                donateX.ShowDialog()
        End Select

    End Sub

    Private Sub 组词_ReCard(c As CyvoTo.Card)
        Me.主面板.Up_card(c)
    End Sub

    ''' <summary>
    ''' BeginInvoke queues the text update without waiting for it.
    ''' </summary>
    Private Sub 提示(消息 As String, Optional 耗时 As Integer = 3)
        Me.Dispatcher.BeginInvoke(New WaitHandler(AddressOf WaitShow), True, 消息)
    End Sub

    Private Sub WaitShow(s As Boolean, m As String)
        Me.Wait.Text = m
    End Sub

    ''' <summary>
    ''' "Save" and "Print" both copy Pnum into the print page number and store str as status; "Over"
    ''' clears the status and hides the print window.
    ''' </summary>
    Private Sub Page_RePrint(typ As String, str As String)
        Select Case typ
            Case "Save"
                Me.打印.打印.页码 = Me.Pnum
                Me.打印.Sta = str
            Case "Print"
                Me.打印.打印.页码 = Me.Pnum
                Me.打印.Sta = str
            Case "Over"
                Me.打印.Sta = ""
                Me.打印.Hide()
            Case "SavePdf"
                Me.PageLi_ReAction("ShowLoading", str)
        End Select
    End Sub

    ''' <summary>
    ''' Any permission other than 唯代理 returns True at once.
    ''' </summary>
    Private Function 唯代理(p As FenmetraPanel.Page) As Boolean '确定是模块介入
        '确定是模块介入
        If p.权限 = 模板权限.唯代理 Then
            ' Empty Support and SaleId are replaced with "molu", and both replacements are written
            ' back to the page and the container.
            If p.Support = "" Then p.Support = "molu"
            If Me.主容器.SaleId = "" Then Me.主容器.SaleId = "molu"
            ' Support "" and SaleId "" both become "molu", so all three tests are False and the
            ' result is False. Support "A" with SaleId "molu" gives True.
            Return (p.Support <> "molu") Or (Me.主容器.SaleId <> "molu") Or (p.Support <> Me.主容器.SaleId)
        Else
            Return True
        End If
    End Function

#End Region

#End Region

#Region "组件"

#Region "数字翻页器"
#End Region
#Region "主容器"
#End Region
#Region "通用题头"

#Region "方圆题头"



#Region "目录页"

#End Region

#End Region

#End Region


#End Region

End Class
