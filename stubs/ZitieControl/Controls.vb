' Stand-ins for the maker's controls (ZitieControl): the pager, the adjust panels, the buttons,
' the left menu, the template picker and the tips list. Plain WPF controls with the members the
' program calls; events are raised by their own buttons, menus and the mouse wheel.
Imports FenmetraPanel
Imports FenmetraPanel.模板

''' <summary>A row of plain buttons, each given as "caption|act"; a click raises ReAction(act).</summary>
Public Class 按钮条
    Inherits UserControl
    Public Event ReAction(Act As String)
    Protected ReadOnly 条 As New WrapPanel With {.VerticalAlignment = VerticalAlignment.Bottom}

    Protected Sub New(ParamArray 按钮 As String())
        Content = 条
        For Each b In 按钮
            Dim s = b.Split("|"c)
            Dim k As New Button With {.Content = s(0)}
            AddHandler k.Click, Sub() RaiseEvent ReAction(s(1))
            条.Children.Add(k)
        Next
    End Sub
End Class

''' <summary>The toolbar and pager: shows 当前页/总页数.</summary>
Public Class pageCtr
    Inherits 按钮条
    Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)
    Private ReadOnly 页 As New TextBlock With {.VerticalAlignment = VerticalAlignment.Center, .Margin = New Thickness(6, 0, 6, 0)}
    Private _当前 As Integer = 1, _总 As Integer = 1

    Public Sub New()
        MyBase.New("新建|New", "打开|Open", "打印|Print", "生成|Generate", "对齐|Align", "配色|ColorSet", "首页|Fpage", "上页|Ppage",
                   "下页|Npage", "末页|Lpage", "跳页|GotoPage", "加页|AddPage", "删页|DelPage", "总页|EditAllPage")
        条.Children.Insert(10, 页)
        显示()
    End Sub

    Public Property 当前页 As Integer
        Get
            Return _当前
        End Get
        Set(v As Integer)
            _当前 = v : 显示()
        End Set
    End Property

    Public Property 总页数 As Integer
        Get
            Return _总
        End Get
        Set(v As Integer)
            _总 = v : 显示()
        End Set
    End Property

    Private Sub 显示()
        页.Text = _当前 & "/" & _总
    End Sub
End Class

''' <summary>The text-position panel.</summary>
Public Class Adjust
    Inherits 按钮条
    Public Sub New()
        MyBase.New("坐标|AjG", "关闭|HideAj")
    End Sub
End Class

''' <summary>The colour panel: grid colour, text colour.</summary>
Public Class CoJust
    Inherits 按钮条
    Public Sub New()
        MyBase.New("格色|CoG", "字色|CoT", "关闭|HideCj")
    End Sub
End Class

''' <summary>The table panel.</summary>
Public Class DgJust
    Inherits 按钮条
    Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)
    Public Sub New()
        MyBase.New("关闭|HideGj")
    End Sub
End Class

''' <summary>An icon button; shows Icon and Text, Fcolor is its text colour.</summary>
Public Class IBtn
    Inherits Button
    Private _图标 As String = "", _文字 As String = ""
    Public Property MouseOverColor As Brush

    Public Property Icon As String
        Get
            Return _图标
        End Get
        Set(v As String)
            _图标 = v : Content = _图标 & _文字
        End Set
    End Property

    Public Property Text As String
        Get
            Return _文字
        End Get
        Set(v As String)
            _文字 = v : Content = _图标 & _文字
        End Set
    End Property

    Public Property Fcolor As Brush
        Get
            Return Foreground
        End Get
        Set(v As Brush)
            Foreground = v
        End Set
    End Property
End Class

''' <summary>A left-menu entry: a click opens its choices (by Text), the chosen one is raised by ReRa;
''' 默认 is shown checked.</summary>
Public Class MenuLi
    Inherits UserControl
    Private Shared ReadOnly 选项 As New Dictionary(Of String, String) From {
        {"纸张", "A3 A4 A5 B5 8K 16K 自定义"}, {"方向", "横向 纵向"}, {"位图", "添加图片 背景图 前景图"},
        {"格网", "田字格 米字格 回字格 八卦格 黄金格 方格 线格 更多 设计 载入"}, {"笔顺格", "添加笔顺格"},
        {"文字", "楷书 行书 行楷书 隶书 笔画 控笔 手写 加载 硬笔 软笔 毛笔 横向书写 纵向书写 纵向书写左起 实心字 空心字 解析字 添加文字格 添加文本"},
        {"矢图", "添加矢量图"}, {"矩形", "添加矩形"}, {"组件", "添加图形"}, {"模块", "加载模块 设计模块 定制"}}
    Private ReadOnly 钮 As New Button
    Private _图标 As String = "", _文字 As String = ""
    Public Event ReRa(s As String)
    Public Property 默认 As String = ""
    Public Property Vip As 软件版本

    Public Sub New()
        Content = 钮
        AddHandler 钮.Click, AddressOf 展开
    End Sub

    Public Property Ico As String
        Get
            Return _图标
        End Get
        Set(v As String)
            _图标 = v : 钮.Content = _图标 & " " & _文字
        End Set
    End Property

    Public Property Text As String
        Get
            Return _文字
        End Get
        Set(v As String)
            _文字 = v : 钮.Content = _图标 & " " & _文字
        End Set
    End Property

    Private Sub 展开(sender As Object, e As RoutedEventArgs)
        Dim s As String = Nothing
        If Not 选项.TryGetValue(_文字, s) Then Return
        Dim m As New ContextMenu With {.PlacementTarget = 钮}
        For Each x In s.Split(" "c)
            Dim i As New MenuItem With {.Header = x, .IsChecked = (x = 默认)}
            AddHandler i.Click, Sub() RaiseEvent ReRa(x)
            m.Items.Add(i)
        Next
        m.IsOpen = True
    End Sub
End Class

''' <summary>The template picker: lists the sheets saved in 地址库.保存字帖 (PNG files whose text
''' chunk holds the page, as 写入模板 writes it); a double click on one raises ReTemplate. The maker's
''' template library is not to be had, so it lists no built-in templates. The mouse wheel over it is
''' handed on by ReDelta.</summary>
Public Class InPage
    Inherits UserControl
    Public Event ReAction(p As FenmetraPanel.Page)
    Public Event ReDelta(i As Integer)
    Public Event ReMore(A As String)
    Public Event ReTemplate(p As FenmetraPanel.Page, 文件 As String)
    Public Property Admin As Boolean
    Private ReadOnly 列表 As New ListBox

    Public Sub New()
        Content = 列表
        AddHandler Loaded, Sub() 刷新首页()
        AddHandler 列表.MouseDoubleClick, Sub() 打开(TryCast(列表.SelectedItem, String))
    End Sub

    ''' <summary>Back to the picker's first page for a new sheet.</summary>
    Public Sub SetNewp()
        刷新首页()
    End Sub

    ''' <summary>Reads the saved sheets again.</summary>
    Public Sub 刷新首页()
        列表.Items.Clear()
        If Not IO.Directory.Exists(地址库.保存字帖) Then Return
        For Each f In IO.Directory.GetFiles(地址库.保存字帖, "*.png")
            列表.Items.Add(IO.Path.GetFileName(f))
        Next
    End Sub

    ''' <summary>Reads the page from the sheet's text: "(" and JSON for a template, else the hex that
    ''' 存储 wrote. A sheet that cannot be read is skipped with a line in the log.</summary>
    Private Sub 打开(名称 As String)
        If 名称 Is Nothing Then Return
        Dim 文件 = IO.Path.Combine(地址库.保存字帖, 名称)
        Try
            Dim s = CyvoTo.EXIF.Img.读PNG(文件)
            If s = "" Then Throw New IO.InvalidDataException("no sheet in the PNG's text")
            s = If(s.StartsWith("("), s.Substring(1), New CyvoTo.MyDes().decrypt(s, CyvoTo.MyDes.编码类型.Hex))
            RaiseEvent ReTemplate(Newtonsoft.Json.JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(s), 文件)
        Catch ex As Exception
            CyvoTo.Tlog.WriteLine(文件 & ": " & ex.Message)
        End Try
    End Sub

    ''' <summary>Lets the user pick a module file under 目录 (below the program's folder); 地址 stays ""
    ''' when none is picked.</summary>
    Public Function 加载模块(目录 As String) As 模块文件
        Dim d As New Microsoft.Win32.OpenFileDialog With {.InitialDirectory = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, 目录)}
        Return New 模块文件 With {.地址 = If(d.ShowDialog() = True, d.FileName, "")}
    End Function

    Protected Overrides Sub OnPreviewMouseWheel(e As MouseWheelEventArgs)
        MyBase.OnPreviewMouseWheel(e)
        RaiseEvent ReDelta(e.Delta)
        e.Handled = True
    End Sub
End Class

''' <summary>A module file picked for the page.</summary>
Public Class 模块文件
    Public Property 地址 As String = ""
End Class

''' <summary>The tips list: the elements of the module set M by 编号, the current one selected.</summary>
Public Class 操作技巧
    Inherits UserControl
    Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)
    Private ReadOnly 列表 As New ListBox
    Public Property M As 模组

    Public Sub New()
        Content = 列表
    End Sub

    Public Sub 重载列表()
        列表.ItemsSource = If(M Is Nothing, Nothing, M.控件库.Select(Function(x) x.编号).ToList())
    End Sub

    Public Sub 刷新列表(编号 As Long)
        重载列表()
        列表.SelectedItem = 编号
    End Sub

    Public Sub 刷新列表(组 As 模组, 编号 As Long)
        M = 组
        刷新列表(编号)
    End Sub
End Class
