' Stand-ins for the maker's property editors (ZitieControl): plain panels that hold the element
' handed to them (行, 元, 图, 文) and hand it back changed by 返回数据; 重载 reloads the shown values.
Imports FenmetraPanel
Imports FenmetraPanel.模板

''' <summary>What every property editor has.</summary>
Public Class 属性面板
    Inherits UserControl
    ''' <summary>True once the window has added the editor and its handlers.</summary>
    Public Property 已加载 As Boolean
    ''' <summary>True where the element belongs to a module.</summary>
    Public Property 模块 As Boolean
    Public Property 当前页 As Integer = 1
    Public Property 序号 As Integer
    Public Property 总量 As Integer
    Public Property 延时 As Integer

    Public Sub 重载(Optional 全部 As Boolean = False)
    End Sub

    Public Sub 重载(提示 As String)
        重载()
    End Sub
End Class

Public Class 全局属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 行, 对 As 操作对象, 提示 As String)
    Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)
    Public Property 行 As New 行
    Public Property [Type] As String = ""
    Public Property Sty As String = ""
End Class

Public Class 文字格属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 行, 对 As 操作对象, 提示 As String)
    Public Event 返回指令(指令 As String, 编号 As Long)
    Public Property 行 As New 行

    Public Sub 设置角度(角度 As Double)
        行.角度 = 角度
    End Sub
End Class

Public Class 模块属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 行, 对 As 操作对象, 提示 As String)
    Public Property 行 As New 行
End Class

''' <summary>The editor of the selected special cells.</summary>
Public Class 文特格属性
    Inherits 属性面板
    Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)

    ''' <summary>Shows the cell properties again.</summary>
    Public Sub 特格属性显示()
        Visibility = Visibility.Visible
    End Sub
End Class

Public Class 笔顺格属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 笔顺, 对 As 操作对象, 提示 As String)
    Public Property 行 As New 笔顺
End Class

Public Class 线框属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 图元, 对 As 操作对象, 提示 As String)
    Public Property 元 As New 图元
End Class

Public Class 图元属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 图元, 对 As 操作对象, 提示 As String)
    Public Property 元 As New 图元
End Class

Public Class 矢画图属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 图元, 对 As 操作对象, 提示 As String)
    Public Property 元 As New 图元
End Class

Public Class 图片属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 图片, 对 As 操作对象, 提示 As String)
    Public Property 图 As New 图片
End Class

Public Class 文字属性
    Inherits 属性面板
    Public Event 返回数据(数据 As 文本, 对 As 操作对象, 提示 As String)
    Public Property 文 As New 文本
End Class
