' Stand-ins for the maker's page renderer: ScrollBox (the scrolling page holder) and
' Template.MainPanel (the page). No rendering engine: the page shows its text (内容) in its font,
' size and colours; every Modi*/Set* applies what was set to that. The properties keep what the
' window sets; the cells, grids and elements are not drawn.
Imports CyvoTo
Imports FenmetraPanel
Imports FenmetraPanel.模板

''' <summary>Holds the page; AddGp registers it by name ("P" and its number) so FindName finds it.</summary>
Public Class ScrollBox
    Inherits UserControl
    Public Event ReAction(Act As String, Msg As String)
    Public Event RePrint(typ As String, str As String)
    Public Event RePage(n As Integer, i As Integer)
    Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)
    Public Event 返回操作(指令 As FenmetraPanel.Page.操作类型, 控件 As 控件)
    Public Event Recard(c As CardLI)
    Private ReadOnly 视 As New ScrollViewer With {.HorizontalScrollBarVisibility = ScrollBarVisibility.Auto}
    Public Property 页参 As New FenmetraPanel.Page
    Public Property Page As String = ""
    Public Property Ptyp As String = ""
    Public Property Pnum As Integer = 1
    Public Shadows Property Content As String = ""
    Public Property Dige As String = ""
    Public Property Weiyi As Thickness
    Public Property SaleId As String = ""
    Public Property uInfo As New User
    Public Property 版本 As 软件版本
    ''' <summary>The module picked to be drawn next.</summary>
    Public Property MoP As New 模块文件

    Public Sub New()
        NameScope.SetNameScope(Me, New NameScope)
        MyBase.Content = 视
    End Sub

    Private ReadOnly Property 面板 As Global.Template.MainPanel
        Get
            Return TryCast(视.Content, Global.Template.MainPanel)
        End Get
    End Property

    Public ReadOnly Property XYNUM As Size
        Get
            Return If(面板 Is Nothing, 页参.XYN, 面板.XYnum)
        End Get
    End Property

    Public Sub AddGp(p As Global.Template.MainPanel, n As Integer)
        Dim 名 = "P" & n
        If FindName(名) IsNot Nothing Then UnregisterName(名)
        RegisterName(名, p)
        视.Content = p
    End Sub

    ''' <summary>Zooms the page.</summary>
    Public Sub ModiView(比例 As Double, 点 As Point)
        If 面板 IsNot Nothing Then 面板.LayoutTransform = New ScaleTransform(比例, 比例, 点.X, 点.Y)
    End Sub

    ''' <summary>Saves a picture of the page as the PNG 文件 (the sheet's data is written into it after).</summary>
    Public Sub saveMade(文件 As String, 后缀 As CyvoTo.文件.后缀类型, 模板 As Boolean)
        Call New GridToBmp().RenderVisaulToBitmap(文件, If(CType(面板, FrameworkElement), Me), 96)
    End Sub

    Public Sub 垂直定位(y As Double)
        视.ScrollToVerticalOffset(y)
    End Sub

    Public Sub ModiLTG()
        If 面板 IsNot Nothing Then 面板.表格偏移 = 页参.LTG : 面板.ModiAll()
    End Sub

    Public Sub ModiWeiyi()
        If 面板 IsNot Nothing Then 面板.Weiyi = Weiyi : 面板.ModiAll()
    End Sub

    Public Sub ModiTool()
        If 面板 IsNot Nothing Then 面板.Tool = 页参.Tool : 面板.ModiAll()
    End Sub

    Public Sub ModiDige(强刷 As Boolean)
        If 面板 IsNot Nothing Then 面板.底格 = Dige : 面板.ModiDige(强刷)
    End Sub

    Public Sub SetTit(标题 As List(Of String))
        If 面板 IsNot Nothing Then 面板.标题 = 标题
    End Sub

    Public Sub SetCon(提示 As String)
        If 面板 IsNot Nothing Then 面板.内容 = Content : 面板.SetCon()
    End Sub

    ''' <summary>The stand-in draws no logo.</summary>
    Public Sub ModiLogo()
    End Sub
End Class

Namespace Global.Template
    ''' <summary>One sheet as the window sets it up.</summary>
    Public Class MainPanel
        Inherits UserControl
        Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)
        Public Event Recard(c As CardLI)
        Private ReadOnly 文 As New TextBlock With {.TextWrapping = TextWrapping.Wrap}

        Public Property 用户 As String = ""
        Public Property 名称 As String = ""
        Public Property 操作 As FenmetraPanel.Page.操作类型
        Public Property 版本 As 软件版本
        Public Property ChaiBI As Boolean
        Public Property 自锁 As Boolean
        Public Property Ptype As String = "Auto"
        Public Property Otype As String = ""
        Public Property Sty As String = ""
        Public Property Page As String = "A4"
        Public Property Fx As String = "纵向"
        Public Property Tool As String = ""
        Public Property 书写 As String = ""
        Public Property 底格 As String = ""
        Public Property 锁定 As String = ""
        Public Property 可调 As String = ""
        Public Property 矢量 As String = ""
        Public Property 内容 As String = " "
        Public Property 笔划 As String = ""
        Public Property 菜单 As String = ""
        Public Property 部首 As String = ""
        Public Property 字条 As String = ""
        Public Property 组合 As String = ""
        Public Property 标题 As New List(Of String)
        Public Property 分页 As 分页类型
        Public Property 事件 As 单元事件
        Public Property 元素 As 内容类型
        Public Property 重复 As 重复类型
        Public Property 叠加 As 叠加形态
        Public Property 字样 As 实心字样
        Public Property 字体 As FontFamily = 字库.默认字体
        Public Property 字号 As Double = 50
        Public Property sNum As Integer
        Public Property 总页数 As Integer = 1
        Public Property 内行 As Integer
        Public Property 内列 As Integer
        Public Property 外行 As Integer
        Public Property 外列 As Integer
        Public Property 长度 As Integer
        Public Property 补位 As Integer
        Public Property 跨行 As Integer
        Public Property 基组 As Integer
        Public Property 背色形式 As Integer
        Public Property TeShuGe As Boolean
        Public Property ChuanTou As Boolean
        Public Property 单元尺寸 As Size
        Public Property Psize As Size
        Public Property XYnum As Size
        Public Property 行列 As New FenmetraPanel.行列
        Public Property 表格偏移 As Point
        Public Property Weiyi As Thickness
        Public Property 外框 As Thickness
        Public Property 内框 As Thickness
        Public Property 框距 As Double
        Public Property 间距 As Double
        Public Property 行距 As Double
        Public Property 组距 As Double
        Public Property 框透 As Double
        Public Property 底格透明 As Double
        Public Property 文字透明 As Double
        Public Property 背景透明 As Double
        Public Property 边框透明 As Double
        Public Property TColor As Brush = 颜色.黑色笔刷
        Public Property Lcolor As Brush
        Public Property DgColor As Brush
        Public Property Gcolor As Brush
        Public Property Bcolor As Brush
        Public Property 整体背景 As Brush
        Public Property 背景色 As Brush
        Public Property 特殊格 As New List(Of 特格)
        Public Property 模组 As New 模组
        Public Property CardLi As New CardLI

        Public Sub New()
            Content = 文
        End Sub

        ''' <summary>The highest page the page's elements reach.</summary>
        Public ReadOnly Property 最大页 As Integer
            Get
                Return If(模组 Is Nothing, 0, 模组.最大页())
            End Get
        End Property

        ''' <summary>Applies the text, font, size and colours.</summary>
        Public Sub ModiAll()
            文.Text = 内容
            文.Margin = Weiyi
            If 字体 IsNot Nothing Then FontFamily = 字体
            If 字号 > 0 Then FontSize = 字号
            Foreground = TColor
            Background = 背景色
        End Sub

        Public Sub ModiEli(提示 As String, 全部 As Boolean)

            ModiAll()

        End Sub
        Public Sub ModiMain(对 As 操作对象)
            ModiAll()
        End Sub
        Public Sub ModiPage()
            ModiAll()
        End Sub
        Public Sub ModiBox()
            ModiAll()
        End Sub
        Public Sub ModiFont()
            ModiAll()
        End Sub
        Public Sub ModiDige(强刷 As Boolean)
            ModiAll()
        End Sub
        Public Sub ModiShuxie()
            ModiAll()
        End Sub
        Public Sub SetCon()
            ModiAll()
        End Sub

        ''' <summary>Shows page 页 (0-based).</summary>
        Public Sub ModiCon(页 As Integer)
            ModiAll()
        End Sub
        Public Sub ModiDiv(编号 As Long)
            ModiAll()
        End Sub
        Public Sub LoadDiv(Optional 提示 As String = "")
            ModiAll()
        End Sub

        ''' <summary>Drops the special-cell settings of cell 编号.</summary>
        Public Sub 清理组特格(编号 As Long)
            特殊格.RemoveAll(Function(t) t.编号 = 编号)
        End Sub

        ''' <summary>Takes card c in place of the card of the same character (or adds it) and hands
        ''' the cards on by Recard.</summary>
        Public Sub SetCard(c As Card)
            Dim i = CardLi.LI.FindIndex(Function(x) x.汉字 = c.汉字)
            If i >= 0 Then CardLi.LI(i) = c Else CardLi.LI.Add(c)
            RaiseEvent Recard(CardLi)
        End Sub

        Public Sub Up_card(c As Card)
            SetCard(c)
        End Sub

        ''' <summary>Starts drawing a new element of the kind 指令 (not drawn by the stand-in).</summary>
        Public Sub 画板(指令 As 模块指令)
        End Sub

        ''' <summary>Shows element c, already in 模组 (not drawn by the stand-in).</summary>
        Public Sub 追加控件(c As 控件)
        End Sub

        ''' <summary>Redraws the module of 行 (not drawn by the stand-in).</summary>
        Public Sub 修模块(行 As 行, 对 As 操作对象, 提示 As String)
        End Sub

        ''' <summary>Ends an arrow-key nudge.</summary>
        Public Sub 微调返回()
        End Sub

        ''' <summary>Clears the page's multi-selection.</summary>
        Public Sub 取消多选()
        End Sub
    End Class
End Namespace
