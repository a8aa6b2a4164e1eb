Imports CyvoTo
Imports FenmetraPanel
Imports FenmetraPanel.模板
Imports FenmetraPanel.全局
Imports Newtonsoft.Json

Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase

    ''' <summary>
    ''' Every dialog's, the pager's, the page's and the grid editor's command comes here. Cell commands
    ''' carry the cell's 编号 and go to the cell helper that answers them; page commands carry the page
    ''' number in 信息, grid commands the grid's name. The special cells are handed back to the page
    ''' and redrawn afterwards.
    ''' </summary>
    Private Sub 主容器_返回指令(指令 As 单元事件, 内容 As 事件内容)
        Select Case 指令
            Case 单元事件.跳转页码
                GotoPage(CInt(内容.信息))
                Return
            Case 单元事件.更改总页码
                原始总页 = CInt(内容.信息)
                新的总页()
                Return
            Case 单元事件.设置变更
                提示(内容.信息, 3)
                Return
            Case 单元事件.底格
                ' -2 is the page's own grid (ReSelect "更多"); other numbers are cells, whole columns
                ' where 行 is 0, or the selected group for -1.
                If 内容.编号 = -2 Then
                    主参数.Dige = 内容.信息
                    SetDige()
                Else
                    特殊底格(内容.编号, 内容.信息, 主参数.XYN.Height)
                End If
                Return
            Case 单元事件.笔顺
                设笔顺格(内容.编号)
            Case 单元事件.控笔
                设控笔事件格(内容.编号)
            Case 单元事件.笔画
                设笔画格(内容.编号)
            Case 单元事件.文字
                设文字事件格(内容.编号)
            Case 单元事件.描红
                设描红格(内容.编号)
            Case 单元事件.描红刷子
                设描红刷子格(内容.编号)
            Case 单元事件.描黄刷子
                设描黄刷子格(内容.编号)
            Case 单元事件.填空刷子
                设填空刷子格(内容.编号)
            Case 单元事件.边左边界
                设边左边界格(内容.编号)
            Case 单元事件.退格擦除
                设退格擦除格(内容.编号)
            Case 单元事件.空格
                设空白格(内容.编号)
            Case 单元事件.删除特格
                删除特格(内容.编号)
            Case Else
                Return
        End Select
        主面板.特殊格 = 主参数.特殊格
        主面板.ModiEli(指令.ToString & ">>>主容器_返回指令", True)
    End Sub

    ''' <summary>
    ''' A choice in the tips list is a command like any other.
    ''' </summary>
    Private Sub 软件操作技巧_返回指令(指令 As 单元事件, 内容 As 事件内容)
        主容器_返回指令(指令, 内容)
    End Sub

    ''' <summary>
    ''' The wheel over the zoom sign steps the view size; a click puts it back to whole.
    ''' </summary>
    Private Sub Image_PreviewMouseWheel(sender As Object, e As MouseWheelEventArgs)
        VWPC.Value += Math.Sign(e.Delta) * VWPC.SmallChange
        e.Handled = True
    End Sub

    Private Sub Image_MouseLeftButtonUp(sender As Object, e As MouseButtonEventArgs)
        VWPC.Value = VWPC.Maximum
    End Sub

    Private Sub Image_MouseEnter(sender As Object, e As MouseEventArgs)
        缩放器.Opacity = 1
    End Sub

    Private Sub Image_MouseLeave(sender As Object, e As MouseEventArgs)
        缩放器.Opacity = 0.6
    End Sub

    ''' <summary>
    ''' Shows or hides the property editors.
    ''' </summary>
    Private Sub 属性箭头_Click(sender As Object, e As RoutedEventArgs)
        属性区.Visibility = IIf(属性区.Visibility = Visibility.Visible, Visibility.Collapsed, Visibility.Visible)
    End Sub

    Private Sub GridSplitter_MouseEnter(sender As Object, e As MouseEventArgs)
        Gsplit.Background = Brushes.SkyBlue
    End Sub

    Private Sub GridSplitter_MouseLeave(sender As Object, e As MouseEventArgs)
        Gsplit.Background = Brushes.Transparent
    End Sub

    ''' <summary>
    ''' Shows the special-cell editor, or hides the editors; 刷新 also reloads its cell properties.
    ''' </summary>
    Private Sub 特格显示(显示 As Boolean, 刷新 As Boolean)
        If 显示 Then
            属性全隐(属性类型.文特格)
        Else
            隐藏属性区()
        End If
        If 刷新 Then 文特格设置.特格属性显示()
    End Sub

    Private Sub 笔顺格设置_返回数据(行 As 笔顺, 对 As 操作对象, 提示 As String)
        If 笔顺格设置.Visibility = Visibility.Visible Then 控件请求("笔顺格设置_返回数据", 行.编号, 对, JsonConvert.SerializeObject(行))
    End Sub

    Private Sub 线框设置_返回数据(元 As 图元, 对 As 操作对象, 提示 As String)
        If 线框设置.Visibility = Visibility.Visible Then 控件请求("线框设置_返回数据", 元.编号, 对, JsonConvert.SerializeObject(元))
    End Sub

    Private Sub 图形设置_返回数据(元 As 图元, 对 As 操作对象, 提示 As String)
        If 图形设置.Visibility = Visibility.Visible Then 控件请求("图形设置_返回数据", 元.编号, 对, JsonConvert.SerializeObject(元))
    End Sub

    Private Sub 矢画图设置_返回数据(元 As 图元, 对 As 操作对象, 提示 As String)
        If 矢画图设置.Visibility = Visibility.Visible Then 控件请求("矢画图设置_返回数据", 元.编号, 对, JsonConvert.SerializeObject(元))
    End Sub

    Private Sub 图片设置_返回数据(图 As 图片, 对 As 操作对象, 提示 As String)
        If 图片设置.Visibility = Visibility.Visible Then 控件请求("图片设置_返回数据", 图.编号, 对, JsonConvert.SerializeObject(图))
    End Sub

    Private Sub 文字设置_返回数据(文 As 文本, 对 As 操作对象, 提示 As String)
        If 文字设置.Visibility = Visibility.Visible Then 控件请求("文字设置_返回数据", 文.编号, 对, JsonConvert.SerializeObject(文))
    End Sub

    ''' <summary>
    ''' As in 模块设置_返回数据: the editor's data goes through a 请求, and only the newest change
    ''' for this control is applied.
    ''' </summary>
    Private Sub 控件请求(操作 As String, 编号 As Long, 对 As 操作对象, 数据 As String)
        Dim 记录 As New 操作记录 With {.操作 = 操作, .编号 = 编号, .目标 = 对, .数据 = 数据}
        Dim 请求 As New 请求
        AddHandler 请求.数据执行, Sub(可以 As Boolean, 结果 As String, 目标 As 操作对象)
                                    If 可以 Then 控件更新(编号, 结果)
                                End Sub
        请求.执行(记录)
    End Sub

    ''' <summary>
    ''' The text-cell editor's row is that control's data, as for the other editors.
    ''' </summary>
    Private Sub 文字格操作(行 As 行, 对 As 操作对象)
        控件更新(行.编号, JsonConvert.SerializeObject(行))
    End Sub

    ''' <summary>
    ''' Stores an editor's data as its control's data in the module set and redraws that control.
    ''' An unknown 编号 changes nothing.
    ''' </summary>
    Private Sub 控件更新(编号 As Long, 数据 As String)
        Dim i As Integer = 主参数.模组.控件库.FindIndex(Function(x) x.编号 = 编号)
        If i < 0 Then Return
        主参数.模组.控件库(i).数据 = 数据
        主面板.模组 = 主参数.模组
        主面板.ModiDiv(编号)
        软件操作技巧.刷新列表(主参数.模组, 编号)
    End Sub

    ''' <summary>
    ''' Asks the server for its newest build number; post_ReGet starts the updater when it is higher.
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
End Class
