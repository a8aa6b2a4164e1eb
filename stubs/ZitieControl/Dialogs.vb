' Stand-ins for the maker's dialogs (ZitieControl): plain windows with the members the program
' calls. Properties keep what is set; the events are declared for the program's handlers.
Imports CyvoTo
Imports FenmetraPanel
Imports FenmetraPanel.模板

''' <summary>A dialog the window keeps and shows again: closing only hides it.</summary>
Public Class 对话窗
    Inherits Window
    Protected Overrides Sub OnClosing(e As ComponentModel.CancelEventArgs)
        e.Cancel = True
        Hide()
    End Sub
End Class

''' <summary>A kept dialog that hands commands back to the page.</summary>
Public Class 指令窗
    Inherits 对话窗
    Public Event 返回指令(指令 As 单元事件, 内容 As 事件内容)
End Class

Public Class Print
    Inherits 指令窗
    ''' <summary>The print job's settings.</summary>
    Public Class 打印设置
        Public Property 页码 As Integer = 1
    End Class
    Public Property 打印 As New 打印设置
    ''' <summary>The state line of a running print or save.</summary>
    Public Property Sta As String = ""
    Public Property 版本 As 软件版本
End Class

Public Class Shengcheng
    Inherits 指令窗
    Public Property 版本 As 软件版本
End Class

Public Class DigeSel
    Inherits 指令窗
    Public Property 编号 As Long
    Public Property 版本 As 软件版本
End Class

Public Class 控笔选择器
    Inherits 指令窗
    Public Property 名称 As String = ""
End Class

Public Class 笔画选择器
    Inherits 指令窗
    Public Property 类 As 内容类型 = 内容类型.笔画
    Public Property 库 As 文字库
    Public Property 版本 As 软件版本
End Class

Public Class 散点设置器
    Inherits 指令窗
    Public Property 编号 As Long
    Public Property 单元 As New 单元
    ''' <summary>Starts over on the cell just handed in.</summary>
    Public Sub SetNew()
    End Sub
End Class

''' <summary>Edits the analysis of one character.</summary>
Public Class 解析设置器
    Inherits 指令窗
    Public Class 解析
        Public Property 单元 As New 单元
    End Class
    Public Property 编号 As Long
    Public Property 解 As New 解析
    Public Sub 新字(字 As String)
        解.单元.卡片.汉字 = 字
    End Sub
End Class

''' <summary>Edits the stroke momentum of one character.</summary>
Public Class 笔势设置器
    Inherits 指令窗
    Public Property 编号 As Long
    Public Property 软件版本 As 软件版本
    Public Property 数据 As New 单元
    Public Sub 新字(字 As String)
        数据.卡片.汉字 = 字
    End Sub
End Class

''' <summary>The text input window; 事件 says what the text is for.</summary>
Public Class 文字输入窗口
    Inherits 指令窗
    Public Property 事件 As 单元事件
    Public Property 内容 As String = ""
    Public Event ReCon(id As String, s As String)
End Class

Public Class 底格设计器
    Inherits 指令窗
    Public Enum 请求方
        共享例
    End Enum
    Public Property 发起 As 请求方
End Class

Public Class Made
    Inherits 指令窗
    Public Property ProxyId As String = ""
End Class

Public Class 纸张设置器 : Inherits 指令窗 : End Class
Public Class 字体选择器 : Inherits 指令窗 : End Class
Public Class 手写字选择器 : Inherits 指令窗 : End Class
Public Class 笔画录入器 : Inherits 指令窗 : End Class
Public Class 区块设置器 : Inherits 指令窗 : End Class
Public Class 部首选择器 : Inherits 指令窗 : End Class
Public Class 流文设置器 : Inherits 指令窗 : End Class
Public Class 拼音组合器 : Inherits 指令窗 : End Class
Public Class 结构选择器 : Inherits 指令窗 : End Class
Public Class 表格设置器 : Inherits 指令窗 : End Class
Public Class 字号选择器 : Inherits 指令窗 : End Class
Public Class 笔顺选择器 : Inherits 指令窗 : End Class
Public Class 常用文本 : Inherits 指令窗 : End Class
Public Class Cell : Inherits 指令窗 : End Class

Public Class 组词选择器
    Inherits 对话窗
    Public Event ReCard(c As Card)
End Class

Public Class 拼音选择器
    Inherits 对话窗
    Public Event ReCard(c As Card)
End Class

''' <summary>Sentence input; I is the module (0 for the page), 序号 the card's place in it.</summary>
Public Class 造句输入器
    Inherits 对话窗
    Public Event ReCard(c As Card, I As Long, 序号 As Integer)
End Class

''' <summary>The colour picker.</summary>
Public Class Cpick
    Inherits Window
    Public Event ReColor(c As 颜色.色彩)
End Class

Public Class 模块设计器
    Inherits Window
    Public Property 版本 As 软件版本
End Class

''' <summary>The copyright notice; "END" ends the program.</summary>
Public Class CopyRight
    Inherits Window
    Public Event ReAction(a As String)
End Class

''' <summary>The update log.</summary>
Public Class UpLog : Inherits Window : End Class

''' <summary>The author's WeChat code.</summary>
Public Class 扫码加微信 : Inherits Window : End Class
