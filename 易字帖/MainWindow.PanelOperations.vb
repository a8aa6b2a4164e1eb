Imports CyvoTo
Imports CyvoTo.数据
Imports CyvoTo.文件
Imports CyvoTo.替换
Imports CyvoTo.寻址

Imports FenmetraControls
Imports FenmetraControls.常用

Imports FenmetraPanel
Imports FenmetraPanel.Page
Imports FenmetraPanel.模板
Imports FenmetraPanel.模板.事件内容

Imports Newtonsoft.Json

Imports System.IO
Imports System.Management
Imports System.Threading
Imports System.Windows
Imports System.Windows.Automation.Peers
Imports System.Windows.Controls.Primitives
Imports System.Windows.Controls.WebBrowser
Imports System.Windows.Markup
Imports System.Windows.Threading
Imports System.Windows.Xps.Packaging

Imports Template

Imports ZitieControl
Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase
    Implements System.Windows.Markup.IComponentConnector
    ''' <summary>
    ''' Refreshes and shows the global-settings editor. Exceptions are caught and dropped, so a
    ''' malformed JSON string leaves the editor unchanged and shows no message.
    ''' </summary>
    Private Sub 全局属性(Optional 信息 As String = "")
        Try
            ' With the default empty string the current 全局设置.行 is kept and only its fields are
            ' refreshed. Because 内容 is assigned after deserializing, 主参数.Content always overrides
            ' any content carried in the JSON.
            If 信息 <> "" Then
                Dim P = JsonConvert.DeserializeObject(Of 行)(信息)
                全局设置.行 = P
            End If
            全局设置.Type = 主参数.Type
            全局设置.Sty = 主参数.Style
            全局设置.行.内容 = 主参数.Content
            全局设置.行.扩展.总页.总页 = 翻页器.总页数
            全局设置.行.扩展.总页.当前 = 翻页器.当前页
            全局设置.重载(True)
            属性全隐(属性类型.全局属性, "全局属性")
        Catch ex As Exception

        End Try
    End Sub
    Public Sub 刷新控件(编号 As Long)
    End Sub

    ''' <summary>
    ''' Carriage returns are stripped before the text is handed to MyDes. The handler is attached
    ''' before the work item is queued, so a 解密结果 event raised by the worker finds it already in
    ''' place.
    ''' </summary>
    Private Sub 读取文件(S As String)
        S = 替换.删除回车(S)
        提示("", 10000)
        Dim Des As New MyDes
        AddHandler Des.解密结果, AddressOf 解密结果
        Des.InPutS = S
        ThreadPool.QueueUserWorkItem(
            Sub()
                Des.Des密文解密()
            End Sub
        )
    End Sub
    Private Sub 解密结果(n As String, S As String)
        提示("", 3)
    End Sub
    Private Sub 取消多选(Optional 激活编号 As Integer = 0, Optional 类别 As 类型 = 类型.文本格)
        Trace.WriteLine("取消多选:::::::" & 激活编号)
        ' The count is read before 清理, because after clearing it would always be zero and the
        ' multi-select teardown would never run.
        Dim 多选 = 选中组.编号.Count > 0
        选中组.清理()
        If 多选 Then
            特格显示(False, False)
            全局.取消多选()
        End If
        ' With the default 激活编号 of 0 the call only clears the selection. A positive number also
        ' picks a group id and shows the matching editor.
        If 激活编号 > 0 Then
            Dim 组编号 As Long
            ' A 模块 id goes through 分组 and a 文本格 id through 分列. Any other 类别 leaves 组编号 unset and
            ' does nothing more.
            Select Case 类别
                Case 类型.模块
                    组编号 = (New 编号).分组(激活编号)
                    软件操作技巧.刷新列表(组编号)
                    属性全隐(属性类型.模组属性, "取消多选", 组编号)
                Case 类型.文本格
                    组编号 = (New 编号).分列(激活编号)
                    软件操作技巧.刷新列表(组编号)
                    属性全隐(属性类型.文本格属性, "取消多选", 组编号)
            End Select
        End If
    End Sub

    Private Sub 拼音_ReCard(C As Card)
        Try
            ' If no element named "P1" exists, or it is not a MainPanel, TryCast returns Nothing
            ' and the SetCard call throws, which the empty Catch swallows.
            Dim P = TryCast(主容器.FindName("P1"), MainPanel)
            P.SetCard(C)
        Catch ex As Exception

        End Try
    End Sub
    Private Sub 结构_ReCard(C As Card, I As Long, 序号 As Integer)
        Try
            ' Every occurrence of both words is removed, so "左右结构" becomes "左右". If C is not a
            ' HanYin, CType throws and the exception is logged.
            CType(C, HanYin).结构 = CType(C, HanYin).结构.Replace("结构", "").Replace("字", "")
            If I = 0 Then
                主面板.SetCard(C)
            Else
                Dim DB As New Dbconn
                DB.更新结构(C)
                主参数.卡片入模组(I, C, 序号)
                主面板.ModiDiv(I)
            End If
        Catch ex As Exception
            Tlog.输出(ex)
        End Try
    End Sub
    Private Sub Panel_Recard(c As CardLI)
        主参数.Cli = c
    End Sub


    ''' <summary>
    ''' 新图 saves the canvas image first, and 模板 picks how the JSON is encoded into the PNG. Any
    ''' failure is shown through Tlog.Msg rather than rethrown.
    ''' </summary>
    Private Sub 写入模板(p As FenmetraPanel.Page, 文件 As String, Optional 同名文本 As Boolean = False, Optional 新图 As Boolean = True, Optional 模板 As Boolean = True)
        Try
            Dim 后缀 = CyvoTo.文件.后缀(文件)
            If 新图 Then
                主容器.saveMade(文件, 后缀, 模板)
            End If
            ' These two passes change the caller's page p itself, not a copy, because they run
            ' before serializing.
            p.Cli.LI.ForEach(Sub(x)
                                 x.笔顺 = New 笔顺库
                             End Sub)
            p.Cli.LI.ForEach(Sub(x)
                                 x.手写.矢量 = ""
                             End Sub)
            Dim S1 = Newtonsoft.Json.JsonConvert.SerializeObject(p)
            提示("", 3)
            S1 = CyvoTo.寻址.转相对(S1)
            ' Deserializing creates new objects, so 清理矢量 below acts on P2's controls and leaves
            ' p's 控件库 untouched.
            Dim P2 = JsonConvert.DeserializeObject(Of FenmetraPanel.Page)(S1)
            提示("", 3)
            P2.模组.控件库.ForEach(Sub(x)
                                       x.清理矢量()
                                   End Sub)
            提示("", 3)
            S1 = JsonConvert.SerializeObject(P2)
            '同名文档
            提示("", 3)
            If 同名文本 Then
                ' The suffix is appended to the full name, so "a.png" gets a companion
                ' "a.png.txt".
                Dim w As New WR With {
                    .FileName = 文件 & ".txt",
                    .FileValue = S1
                }
                w.Create()
            End If

            If 模板 Then
                '写PNG
                Dim S2 As String = "(" & 汉字转UT(S1)
                EXIF.Img.写PNG(文件, S2)
            Else

                S1 = 存储(S1)
                EXIF.Img.写PNG(文件, S1)
            End If
        Catch ex As Exception
            Tlog.Msg(ex, "易字帖模板读写错误")
        End Try
    End Sub

    Private Sub Dgjust_返回指令(指令 As 单元事件, 编号 As 事件内容)
    End Sub
#Disable Warning BC42105
#Disable Warning BC42106

    Private Sub 主容器_返回操作(指令 As 操作类型, 控件 As FenmetraPanel.模板.控件)
        Select Case 指令
            Case 操作类型.模块移动
                软件操作技巧.M = 主参数.模组
                软件操作技巧.刷新列表(控件.编号)
            Case 操作类型.模块删除
                ' 新的总页 gets a one-page range starting at 0 for this control before the control is
                ' removed from 控件库.
                Dim E = New 页 With {.编号 = 控件.编号, .起始 = 0, .页数 = 1}
                新的总页(E)
                Dim i = 主参数.模组.控件库.FindIndex(Function(x) x.编号 = 控件.编号)
                ' FindIndex returns -1 when no control has this 编号, so RemoveAt is skipped rather
                ' than throwing.
                If i >= 0 Then
                    主参数.模组.控件库.RemoveAt(i)
                End If
                软件操作技巧.M = 主参数.模组
                软件操作技巧.刷新列表(控件.编号)
                属性全隐(属性类型.模组全局)
            Case 操作类型.控件角度
                ' Only text-grid controls carry an angle. The 内容 operation below does nothing.
                Select Case 控件.类型
                    Case 控件类型.文本格
                        Dim Bp As 行 = JsonConvert.DeserializeObject(Of 行)(控件.数据)
                        文字格设置.设置角度(Bp.角度)
                End Select
            Case 操作类型.内容
            Case 操作类型.属性
                主参数.模组 = 主面板.模组
                If Not 停滞中 Then
                    ' Each case shows its editor with 控件.编号 as Kid, deserializes 控件.数据 into that
                    ' editor, stamps the pager totals and only then calls 重载, so the reload sees
                    ' the new totals.
                    Select Case 控件.类型
                        Case 控件类型.模组
                            属性全隐(属性类型.模组属性, "主容器_返回操作>>>>>模组", 控件.编号)
                            Dim M = JsonConvert.DeserializeObject(Of FenmetraPanel.模块)(控件.数据)
                            模块设置.序号 = 控件.序号
                            模块设置.行 = M.参
                            模块设置.行.扩展.总页.总页 = 翻页器.总页数
                            模块设置.行.扩展.总页.当前 = 翻页器.当前页
                            模块设置.重载()
                        Case 控件类型.文本格
                            属性全隐(属性类型.文本格属性, "主容器返回操作》》》》》属性", 控件.编号)
                            文字格设置.行 = JsonConvert.DeserializeObject(Of 行)(控件.数据)
                            文字格设置.行.扩展.总页.总页 = 翻页器.总页数
                            文字格设置.行.扩展.总页.当前 = 翻页器.当前页
                            文字格设置.重载()
                        ' The global case reuses 全局属性, which replaces 全局设置.行 with this data.
                        Case 控件类型.全局设置
                            全局属性(控件.数据)
                        Case 控件类型.笔顺格
                            属性全隐(属性类型.笔顺格属性, "主容器_返回操作>>>>>笔顺", 控件.编号)
                            笔顺格设置.行 = JsonConvert.DeserializeObject(Of FenmetraPanel.模板.笔顺)(控件.数据)
                            笔顺格设置.行.扩展.总页.总页 = 翻页器.总页数
                            笔顺格设置.行.扩展.总页.当前 = 翻页器.当前页
                            笔顺格设置.重载()
                        Case 控件类型.图元
                            Dim T As FenmetraPanel.模板.图元 = JsonConvert.DeserializeObject(Of FenmetraPanel.模板.图元)(控件.数据)
                            ' A 方 element goes to the shape editor and every other 图元 type to the
                            ' frame editor.
                            Select Case T.类型
                                Case FenmetraPanel.模板.图元.图元类型.方
                                    属性全隐(属性类型.图元属性, "主容器_返回操作>>>>>图元", 控件.编号)
                                    图形设置.元 = T
                                    图形设置.元.扩展.总页.总页 = 翻页器.总页数
                                    图形设置.当前页 = 翻页器.当前页
                                    图形设置.重载()
                                Case Else
                                    属性全隐(属性类型.线框属性, "主容器_返回操作>>>>>图元", 控件.编号)
                                    线框设置.元 = T
                                    线框设置.元.扩展.总页.总页 = 翻页器.总页数
                                    线框设置.当前页 = 翻页器.当前页
                                    线框设置.重载()
                            End Select

                        Case 控件类型.矢画图
                            属性全隐(属性类型.矢图属性, "主容器_返回操作>>>>>矢图", 控件.编号)
                            矢画图设置.元 = JsonConvert.DeserializeObject(Of FenmetraPanel.模板.图元)(控件.数据)
                            矢画图设置.Visibility = Visibility.Visible
                            矢画图设置.元.扩展.总页.总页 = 翻页器.总页数
                            矢画图设置.当前页 = 翻页器.当前页
                            矢画图设置.重载("主容器_返回操作")
                        ' Picture and text also scroll the container to the element's Y coordinate
                        ' after reloading.
                        Case 控件类型.图片
                            属性全隐(属性类型.图片属性, "主容器_返回操作>>>>>图片", 控件.编号)
                            图片设置.模块 = False
                            图片设置.图 = JsonConvert.DeserializeObject(Of 图片)(控件.数据)
                            图片设置.图.扩展.总页.总页 = 翻页器.总页数
                            图片设置.当前页 = 翻页器.当前页
                            图片设置.重载()
                            主容器.垂直定位(图片设置.图.坐标.Y)
                        Case 控件类型.文本
                            属性全隐(属性类型.文字属性, "主容器_返回操作>>>>>文本", 控件.编号)
                            文字设置.模块 = False
                            文字设置.序号 = 控件.序号
                            文字设置.总量 = 控件.总量
                            文字设置.文 = JsonConvert.DeserializeObject(Of 文本)(控件.数据)
                            文字设置.文.扩展.总页.总页 = 翻页器.总页数
                            文字设置.当前页 = 翻页器.当前页
                            文字设置.重载()
                            主容器.垂直定位(文字设置.文.坐标.Y)
                    End Select
                    属性箭头.FIcon = 图标输入("E665")
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Only 文本格属性 and 模块属性 are handled. Any other 属性类型 is ignored.
    ''' </summary>
    Private Sub 主参数_返回控件(控件 As 属性类型, 序号 As Integer, 数据 As String)
        Select Case 控件
            Case 属性类型.文本格属性
                属性全隐(属性类型.文本格属性, "主参数_返回控件")
                文字格设置.行 = JsonConvert.DeserializeObject(Of 行)(数据)
                文字格设置.行.扩展.总页.总页 = 翻页器.总页数
                文字格设置.行.扩展.总页.当前 = 翻页器.当前页
                文字格设置.重载()
            ' The module editor takes 序号 from the argument rather than from the JSON. 主面板.LoadDiv
            ' runs last, after the editor has reloaded.
            Case 属性类型.模块属性
                '转换
                Dim M = JsonConvert.DeserializeObject(Of FenmetraPanel.模块)(数据)
                属性全隐(属性类型.模组属性, , M.编号)
                模块设置.序号 = 序号
                模块设置.行 = M.参
                模块设置.行.扩展.总页.总页 = 翻页器.总页数
                模块设置.行.扩展.总页.当前 = 翻页器.当前页
                模块设置.重载()
                主面板.LoadDiv()

        End Select
    End Sub
#Enable Warning BC42106
#Enable Warning BC42105
End Class
