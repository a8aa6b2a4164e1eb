' Routes the toolbar's action strings to window behaviour: creating or opening a document, showing
' the adjustment panels, printing, generating, paging and changing the page count. Most editing
' actions run only while Index is hidden, that is, once a template has been chosen. Page-count
' changes first set 原始总页 and then call 新的总页, which reconciles it with 页码库 and reports the result
' through PageNum. 停滞响应 raises the 停滞中 flag and starts 停滞.执行 on a worker thread; a true answer in
' 停滞_可否执行 clears the flag again on the dispatcher thread.
Imports System.Windows
Imports System.Windows.Media
Imports Newtonsoft.Json

Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase

    Private Sub pageCtr_ReAction(Act As String)
        Select Case Act
            Case "New"
                ' Only asks to save while an editing page is showing. Choosing 保存 saves and keeps
                ' the current page; choosing 放弃 returns to the template list and resets InPage.
                ' Any answer, cancel included, then resizes the top row to ProBox's height minus 5
                ' and collapses the bottom row.
                If Index.Visibility <> Visibility.Visible Then
                    Dim s As CyvoTo.指令集 = FenmetraControls.Msg.保存("新建将会丢失当前正在制作的内容,是否要先保存而后再新建", 200, Nothing, 14)
                    If s = CyvoTo.指令集.保存 Then
                        保存字帖()
                    End If
                    If s = CyvoTo.指令集.放弃 Then
                        Me.Index.Visibility = Visibility.Visible
                        左侧按钮动画()
                        InPage.SetNewp()
                    End If
                    GpTop.Height = New GridLength(ProBox.ActualHeight - 5)
                    GpBoot.Height = New GridLength(0)
                End If
            Case "Back"
                Me.Index.Visibility = Visibility.Hidden
            Case "Open"
                Dim b As New Microsoft.Win32.OpenFileDialog
                b.Filter = "易字帖文件(*.Ezt)|*.ezt"
                If b.ShowDialog() Then
                    Dim Path As String = b.FileName
                    Dim T As New CyvoTo.MyJson With {
                        .Obj = 主参数,
                        .Path = Path
                    }
                    ' The stored JSON may hold file URLs under a fixed absolute prefix. That
                    ' prefix is rewritten to the application's base directory, with backslashes
                    ' turned into slashes, so the paths resolve on this machine.
                    Dim jsn As String = T.ReadJsonD.Replace(
                        "file:///D:/VS2017/WPF/EZiTie/EZiTie/bin/Release/",
                        "file:///" + AppDomain.CurrentDomain.BaseDirectory.Replace("\", "/"))
                    Dim js As FenmetraPanel.Page = JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(jsn)
                    ' Marking the page as Load lets Index_ReAction treat it as an opened file
                    ' rather than a new template.
                    js.操作 = FenmetraPanel.Page.操作类型.Load
                    Index_ReAction(js)
                End If
            Case "Font"
            Case "Align"
                If Index.Visibility = Visibility.Hidden Then
                    Adjust.Visibility = Visibility.Visible
                Else
                    FenmetraControls.MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing, 14, "FFFFFF", "7F000000")
                End If
            Case "ColorSet"
                If Index.Visibility = Visibility.Hidden Then
                    Cojust.Visibility = Visibility.Visible
                Else
                    FenmetraControls.MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing, 14, "FFFFFF", "7F000000")
                End If
            Case "Print"
                ' Print shows its window modelessly after receiving the page count and version, so
                ' GetUid runs straight away. Generate, by contrast, waits in ShowDialog.
                If Index.Visibility = Visibility.Hidden Then
                    打印.打印.页码 = 翻页器.总页数
                    打印.版本 = 版本
                    打印.Show()
                    Call GetUid(False)
                Else
                    FenmetraControls.MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing, 14, "FFFFFF", "7F000000")
                End If
            Case "AjG"
                FenmetraControls.Msg.Warning("旧的坐标调整方式已经更改为:按住右Alt,同时在主界面上拖动鼠标即可调整文本域坐标", 200, Nothing, 14)
            Case "CoG"
                Dim Pick As ZitieControl.Cpick = New ZitieControl.Cpick()
                AddHandler Pick.ReColor, AddressOf Pick_ReColor
                Pick.ShowDialog()
            Case "CoT"
                Dim Pick As ZitieControl.Cpick = New ZitieControl.Cpick()
                AddHandler Pick.ReColor, AddressOf Pick_T_ReColor
                Pick.ShowDialog()
            Case "HideAj"
                Adjust.Visibility = Visibility.Hidden
            Case "HideCj"
                Cojust.Visibility = Visibility.Hidden
            Case "HideGj"
                表格设置.Visibility = Visibility.Hidden
            Case "Npage"
                Dim p As Integer = Int(翻页器.当前页)
                Dim P1 As Integer = 翻页器.总页数
                ' P1 is already an Integer, so the fractional term is always zero and maxp equals
                ' P1. For example, on page 3 of 5 the next page is 4; on page 5 nothing happens.
                Dim maxp As Integer = Int(P1) + IIf(P1 - Int(P1) > 0, 1, 0)
                If p < maxp Then
                    p = p + 1
                    GotoPage(p)
                End If
            Case "Ppage"
                Dim p As Integer = Int(翻页器.当前页)
                If p <= 1 Then Exit Sub
                p = p - 1
                GotoPage(p)
            Case "Fpage"
                GotoPage(1)
            Case "Lpage"
                Dim p As Integer = 翻页器.总页数
                ' Drag layouts count pages in DragPc, which Page_RePage sets, rather than in
                ' 翻页器.总页数.
                If 主参数.Type = "Drag" Then p = DragPc
                GotoPage(p)
            Case "Generate"
                If Index.Visibility = Visibility.Hidden Then
                    生成.版本 = 版本
                    生成.ShowDialog()
                Else
                    FenmetraControls.MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing, 14, "FFFFFF", "7F000000")
                End If
            Case "AddPage"
                ' Padding text from 追加 is appended to Content and the wanted total is raised by
                ' one. 新的总页 then keeps the larger of that and 页码库's maximum; for instance, 总页 4
                ' with a maximum of 3 gives 5.
                Try
                    主参数.Content = 主参数.Content + CyvoTo.替换.追加(主参数.Snum, " ", True)
                    原始总页 = 主参数.总页 + 1
                    新的总页()
                Catch ex As Exception

                End Try
            Case "DelPage"
                ' A deletion can only lower the total as far as 页码库's maximum allows. If content
                ' still reaches page 5, a total of 5 stays 5.
                Try
                    原始总页 = 主参数.总页 - 1
                    新的总页("DelPage")
                Catch ex As Exception

                End Try
            Case "EditAllPage"
                Try
                    If Index.Visibility = Visibility.Visible Then
                        FenmetraControls.MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing, 14, "FFFFFF", "7F000000")
                    Else
                        输入.事件 = FenmetraPanel.模板.单元事件.更改总页码
                        输入.内容 = 主参数.总页
                        输入.ShowDialog()
                    End If
                Catch ex As Exception

                End Try
            Case "GotoPage"
                Try
                    If Index.Visibility = Visibility.Visible Then
                        FenmetraControls.MessageBoxY.Warning("请先选择模板，然后进行设置", 200, Nothing, 14, "FFFFFF", "7F000000")
                    Else
                        输入.事件 = FenmetraPanel.模板.单元事件.跳转页码
                        输入.内容 = 翻页器.当前页
                        输入.ShowDialog()
                    End If
                Catch ex As Exception

                End Try
            Case "刷新"
                Try
                    GotoPage(翻页器.当前页)
                Catch ex As Exception

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Sets the total to the larger of the wanted count and the highest page 页码库 finds for P, then
    ''' always reports it with the "NewPnum" hint.
    ''' </summary>
    Private Sub 新的总页(P As FenmetraPanel.页)
        主参数.总页 = Math.Max(原始总页, 页码库.最大页(P))
        PageNum("NewPnum")
    End Sub

    ''' <summary>
    ''' Works like the overload above, but without a page argument and with a caller-chosen hint,
    ''' which DelPage uses.
    ''' </summary>
    Private Sub 新的总页(Optional 提示 As String = "NewPnum")
        主参数.总页 = Math.Max(原始总页, 页码库.最大页())
        PageNum(提示)
    End Sub

    ''' <summary>
    ''' Each target gets its own brush of the picked colour, so the stored parameters and the
    ''' displayed panel show the same grid colour.
    ''' </summary>
    Private Sub Pick_ReColor(c As CyvoTo.颜色.色彩)
        主参数.Gcolor = New SolidColorBrush(c.色彩)
        主面板.Bcolor = New SolidColorBrush(c.色彩)
        主面板.DgColor = New SolidColorBrush(c.色彩)
    End Sub
    Private Sub Pick_T_ReColor(c As CyvoTo.颜色.色彩)
        主参数.Tcolor = New SolidColorBrush(c.色彩)
        主面板.TColor = New SolidColorBrush(c.色彩)
    End Sub

    Private Sub VipBtn_Click(sender As Object, e As RoutedEventArgs)
        Dim donate As ZitieControl.donate = New ZitieControl.donate With {
            .Width = 1000,
            .Height = 600,
            .Title = "版本介绍",
            .版本 = 版本,
            .代理 = Comm.ProXy,
            .Type = ZitieControl.donate.类型.版本
        }
        donate.ShowDialog()
    End Sub

    Private Sub BindBtn_Click(sender As Object, e As RoutedEventArgs)
        wx.Type = "LinkId"
        ' Removing the handler before adding it keeps a single subscription however often the
        ' button is clicked.
        RemoveHandler wx.ReAction, AddressOf ReAction
        AddHandler wx.ReAction, AddressOf ReAction
        wx.ShowDialog()
    End Sub

    ''' <summary>
    ''' i arrives zero-based and n is the page total, so i = 0 with n = 4 shows page 1 of 4.
    ''' </summary>
    Private Sub Page_RePage(n As Integer, i As Integer)
        DragPc = n
        DragPn = i + 1
        翻页器.总页数 = DragPc
        翻页器.当前页 = DragPn
    End Sub
    Private Sub InPage_ReDelta(i As Integer)
        ' Subtracting the delta scrolls back by i; an offset of 300 with i = 120 becomes 180.
        Dim p As Double = Index.VerticalOffset
        Index.ScrollToVerticalOffset(p - i)
    End Sub
    Private Sub InPage_ReMore(A As String)
        定制.ProxyId = Comm.ProXy
        定制.ShowDialog()
    End Sub
    Private Sub Page_Recard(c As CyvoTo.CardLI) Handles 主容器.Recard
        主参数.Cli = c
    End Sub

    Private Sub MainWindow_Activated(sender As Object, e As EventArgs) Handles Me.Activated
    End Sub

    Private Sub 停滞响应(提示 As String)
        停滞中 = True
        Dim G As New FenmetraPanel.全局.操作记录
        With G
            .操作 = "停滞操作"
            .编号 = 1001010
            .数据 = 提示
        End With
        停滞.CZ = G
        停滞.延时 = 1000
        ' 停滞.执行 runs on a new thread, so its delay does not block the UI thread while 停滞中 stays
        ' true.
        Call New System.Threading.Thread(AddressOf 停滞.执行).Start()
    End Sub

    Private Sub 停滞_可否执行(可以 As Boolean, 数据 As String, 目标 As FenmetraPanel.模板.操作对象)
        If 可以 Then
            ' The worker-thread callback is marshalled through the window's Dispatcher before 停滞任务
            ' runs; nothing is done when 可以 is false, so the flag stays set.
            Me.Dispatcher.Invoke(New RunHandler(AddressOf 停滞任务), 数据)
        End If
    End Sub

    Private Sub 停滞任务(提示 As String)
        停滞中 = False
    End Sub
End Class
