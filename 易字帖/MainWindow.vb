' Holds the main window's state as fields: one instance of each selector, setter and input dialog,
' one property object per element type, page counters, and request and timer objects. All of them
' are created when the window is constructed. The constructor only builds the XAML-defined
' interface.
Imports System.Windows.Controls
Imports CyvoTo
Imports FenmetraControls
Imports FenmetraPanel
Imports FenmetraPanel.全局
Imports FenmetraPanel.基础
Imports FenmetraPanel.模板
Imports ZitieControl
Imports Newtonsoft
Imports System.Windows.Controls.Primitives

Partial Public Class MainWindow
    Inherits WindowBase
    Dim MyName As String = "MainWindow>"
    ''' <summary>
    ''' The text is padded with four CRLF pairs at each end, and each paragraph is indented four
    ''' spaces.
    ''' </summary>
    Dim 版权声明 As String = vbCrLf & vbCrLf & vbCrLf & vbCrLf & "    是缘分让你我相遇,并让你看到了这个内容。《易字帖》软件由某市【青山居士】开发，" & vbCrLf & "    软件未进行任何形式的加密，欢迎各位朋友参观我的代码，并为我指出不足、不缜密或者有漏洞的地方。居士我深表感谢。" & vbCrLf & "    但，整个作品毕竟是我辛勤劳动的结果，还请您尊重我的劳动，不要贸然破解、传播、拷贝等商业用途。" & vbCrLf & "    否则，我将有权通过法律手段进行维权并索赔经济损失，对于未经合法授权的组织和机构，同样也在追责范围。" & vbCrLf & "    居士靠此软件养家糊口而已，你我同根生、相煎何太急，请您高抬贵手。" & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "    "
    Dim 已显示公告 As Boolean = False
    Dim 固定总页 As Integer = 0
    Dim 原始总页 As Integer = 0
    Dim 打印 As New Print
    Dim 纸设 As New 纸张设置器
    Dim 生成 As New Shengcheng
    Dim 版本 As 软件版本 = 0
    Dim wx As New Weixin
    Dim DgSel As New DigeSel
    Dim 字选 As New 字体选择器
    Dim 手写 As New 手写字选择器
    Dim 控笔 As New 控笔选择器
    Dim 笔画 As New 笔画选择器
    Dim 手笔 As New 笔画录入器
    Dim 散点 As New 散点设置器
    Dim 区块 As New 区块设置器
    Dim 组词 As New 组词选择器
    ''' <summary>
    ''' 部首 reuses the 笔画选择器 type, with 类, 库 and Title set through an object initializer. It is a
    ''' separate instance from 部选, which is a 部首选择器.
    ''' </summary>
    Dim 部首 As New 笔画选择器 With {.类 = 模板.内容类型.部首, .库 = 模板.文字库.部首, .Title = "..部首选择器"}
    Dim 部选 As New 部首选择器
    Dim 输入 As New 文字输入窗口
    Dim 流输 As New 流文设置器
    Dim 拼音 As New 拼音选择器
    Dim 音组 As New 拼音组合器
    Dim 结构 As New 结构选择器
    Dim 造句 As New 造句输入器
    Dim 底设 As New 底格设计器
    Dim 行列 As New 表格设置器
    Dim 字号 As New 字号选择器
    Dim 解析 As New 解析设置器
    Dim 笔势 As New 笔势设置器
    Dim 笔顺 As New 笔顺选择器
    Dim 常文 As New 常用文本
    Dim 定制 As New Made
    Dim 尺寸 As New Cell
    Dim 主参数 As New FenmetraPanel.Page
    Dim Pnum As Integer = 1
    Public Event CloseFrom As CloseFromEventHandler
    Dim ICID As Integer = 0
    Dim PN As New 请求 '单次页码异步队列通知池
    Dim Online As New Sleep(0, 60000)
    Dim 开始时间 As Long = Unix.Unix(0)
    Dim Sleep As New Sleep(0, 4000)
    Dim Datmp As New List(Of donate)
    Dim Ceshi As New DefaultAsynNotify
    Dim 试用申请 As Boolean = False
    Dim 代理请求 As Boolean = False
    Dim 页码库 As New 页码
    Dim DragPn As Integer = 1
    Dim DragPc As Integer = 1
    Dim Rtimes As Long = 0
    Dim 停滞 As New 请求 '用于解决页码变更时的忙碌状态
    Dim 停滞中 As Boolean = False
    Dim 选中组 As New 选择组 '进入连选的子元素
    Dim 全局设置 As New 全局属性
    Dim 文字格设置 As New 文字格属性
    Dim 模块设置 As New 模块属性
    Dim 文特格设置 As New 文特格属性
    Dim 笔顺格设置 As New 笔顺格属性
    Dim 线框设置 As New 线框属性
    Dim 图片设置 As New 图片属性
    Dim 矢画图设置 As New 矢画图属性
    Dim 图形设置 As New 图元属性
    Dim 文字设置 As New 文字属性
    ''' <summary>
    ''' Starts as 属性类型.未知 until another member assigns a specific property type.
    ''' </summary>
    Dim 当前属性 As 属性类型 = 属性类型.未知
    Dim ProsHeight As Single = 500
    Dim SXhandle As [Delegate]
    Const PubMsg = "软件作者邀请您加入""字帖设计交流群"",同各地书法老师及字帖设计者交流行业经验及字帖设计制作经验," & vbCrLf & "添加作者微信:qingshanjushi,作者邀请您入群"
    Dim 文件名 As String = ""

    ''' <summary>
    ''' VB runs every field initializer above before this body, so all dialogs and property objects
    ''' already exist when InitializeComponent runs.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub
End Class
