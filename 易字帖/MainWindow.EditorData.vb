' Carries results from the cell, module and text-cell settings panels back into the main window's
' shared data. The cell handler applies one command to every selected cell number by upserting
' entries in 主参数.特殊格, sometimes opens an editor dialog for the first selected cell, then hands the
' list to 主面板 and redraws through ModiEli. The module and text-cell handlers act only while their
' panel is visible: they wrap the row as JSON in an 操作记录 and run it through a 请求. That request's
' 数据执行 callback deserializes the row and applies it, through 模块更新 (page count and module redraw)
' or 文字格操作.
Imports System.Windows
Imports CyvoTo
Imports FenmetraPanel
Imports Newtonsoft.Json
Imports ZitieControl
Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase

#Region "文字格设置返回数据"
    ''' <summary>
    ''' Most cases use the same upsert: look up each selected 编号 in 主参数.特殊格, change one field on the
    ''' match, or else append a new 特格 carrying that 编号 and value. For example, with selection [3,
    ''' 7] and an existing entry for 7 only, entry 7 is changed and a new entry for 3 is appended.
    ''' 字样 and 状态 are separate fields, so a 状态 command keeps an earlier 字样 and the reverse. Whatever
    ''' the case, after End Select the list is assigned to 主面板.特殊格 and ModiEli runs with the command
    ''' name in its label.
    ''' </summary>
    Private Sub 文特格设置_返回指令(指令 As 单元事件, 内容 As 事件内容)
        Select Case 指令
            Case 单元事件.其他
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            ' 使用特格 gives the selected cells the 繁体 style.
            Case 单元事件.使用特格
                选中组.编号.ForEach(Sub(x)
                                        ' FindIndex returns -1 when no entry has this 编号, which
                                        ' sends control to the append branch. It returns the first
                                        ' match, so only that entry is changed.
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).字样 = 实心字样.繁体
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.字样 = 实心字样.繁体
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.简体
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).字样 = 实心字样.简体
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.字样 = 实心字样.简体
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            ' The case names and the stored values differ: 大写 stores 实心字样.大武 and 小写 stores
            ' 实心字样.正体.
            Case 单元事件.大写
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).字样 = 实心字样.大武
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.字样 = 实心字样.大武
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.小写
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).字样 = 实心字样.正体
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.字样 = 实心字样.正体
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            ' Stores the 直接解析 style first, so the Find below has an entry for the first selected
            ' number, then prepares and opens the 解析 dialog.
            Case 单元事件.直接解析
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).字样 = 实心字样.直接解析
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.字样 = 实心字样.直接解析
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
                解析.编号 = 0
                ' 方格 starts as a new 单元 so the dialog setup below still has an object if anything
                ' in the Try throws. That includes First on an empty selection, which is the
                ' standard LINQ behaviour.
                Dim 方格 As New 单元
                Try
                    方格 = 特格转单元(主参数.特殊格.Find(Function(x) x.编号 = 选中组.编号.First))
                    方格.底格 = New DLineS With {.Name = "方格"}
                    方格.卡片.汉字 = 选中组.文字.Last
                    方格.字体 = 选中组.字体
                Catch ex As Exception
                    ' The exception is only logged. The dialog still opens with whatever 方格 held
                    ' when the exception was raised.
                    Tlog.输出(ex)
                End Try


                解析.解.单元.状态 = 内容类型.汉字
                解析.解.单元.卡片.汉字 = 方格.卡片.汉字
                解析.解.单元.字体 = 方格.字体
                解析.解.单元.边框 = New Thickness(0)
                解析.新字(方格.卡片.汉字)
                解析.ShowDialog()


            ' Stroke editing sets two fields on each selected cell: 叠加 becomes 笔势 and 字样 becomes
            ' 笔顺. The 笔势 editor then opens for the first selected cell, with its data set in the
            ' same way as for 解析, plus 软件版本.
            Case 单元事件.编辑笔势
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).叠加 = 叠加形态.笔势
                                            主参数.特殊格(序号).字样 = 实心字样.笔顺

                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.叠加 = 叠加形态.笔势
                                            特有格.字样 = 实心字样.笔顺

                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
                笔势.编号 = 0
                ' This fallback cell works the same way as the one in the 直接解析 case, so a failed
                ' conversion still leaves the editor with a usable 单元.
                Dim 方格 As New 单元
                Try
                    方格 = 特格转单元(主参数.特殊格.Find(Function(x) x.编号 = 选中组.编号.First))
                    方格.底格 = New DLineS With {.Name = "方格"}
                    方格.卡片.汉字 = 选中组.文字.Last
                    方格.字体 = 选中组.字体
                Catch ex As Exception
                    ' Logged only. The 笔势 editor is still filled and shown.
                    Tlog.输出(ex)
                End Try
                笔势.软件版本 = 版本
                笔势.数据.状态 = 内容类型.汉字
                笔势.数据.卡片.汉字 = 方格.卡片.汉字
                笔势.数据.字体 = 方格.字体
                笔势.数据.边框 = New Thickness(0)
                笔势.新字(方格.卡片.汉字)
                笔势.ShowDialog()
            ' Uses the same 笔势 overlay as stroke editing, but with the 至臻 style. This dialog
            ' receives the whole 单元 rather than single fields, so 状态 is forced to 汉字 inside the
            ' Try. SetNew is called before ShowDialog.
            Case 单元事件.散点
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).叠加 = 叠加形态.笔势
                                            主参数.特殊格(序号).字样 = 实心字样.至臻

                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.叠加 = 叠加形态.笔势
                                            特有格.字样 = 实心字样.至臻
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)

                散点.编号 = 0
                Dim 方格 As New 单元
                Try
                    方格 = 特格转单元(主参数.特殊格.Find(Function(x) x.编号 = 选中组.编号.First))
                    方格.状态 = 内容类型.汉字
                    方格.底格 = New DLineS With {.Name = "方格"}
                    方格.卡片.汉字 = 选中组.文字.Last
                    方格.字体 = 选中组.字体
                Catch ex As Exception
                    ' Logged only. 散点 still gets 方格 and opens.
                    Tlog.输出(ex)
                End Try
                散点.单元 = 方格
                散点.SetNew()
                散点.ShowDialog()
            Case 单元事件.其他释义
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).字样 = 实心字样.其他释义
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.字样 = 实心字样.其他释义
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            ' 内容.信息 is JSON for a font library, and only its 名称 is kept. Unlike the other cases,
            ' selected cells without an entry are skipped, so no entry is created just to hold a
            ' font.
            Case 单元事件.字库
                Dim 字库 As FenmetraPick.系统字体.字库 = JsonConvert.DeserializeObject(Of FenmetraPick.系统字体.字库)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).汉字库 = 字库.名称
                                        End If
                                    End Sub)
            ' This and the next cases change only 状态, the content type of the cell, and leave 字样
            ' and 叠加 as they were.
            Case 单元事件.圆圈
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.圆圈
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.圆圈
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.汉字
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.汉字
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.汉字
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.单格
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.单格
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.单格
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.佛头
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.佛头
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.佛头
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.笔顺
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.笔顺
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.笔顺
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.组字
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.组字
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.组字
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.组框
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.组框
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.组框
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.九宫格
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.九宫格
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.九宫格
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            ' The 空格 command stores 内容类型.空白.
            Case 单元事件.空格
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格(序号).状态 = 内容类型.空白
                                        Else
                                            Dim 特有格 As New 特格
                                            特有格.编号 = x
                                            特有格.状态 = 内容类型.空白
                                            主参数.特殊格.Add(特有格)
                                        End If
                                    End Sub)
            Case 单元事件.字色
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.底色
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.描红
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.字号
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.偏移
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.缩放
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.透明
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.粗细
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            ' Removes the entry for each selected number, if any; numbers without one are ignored.
            ' The list is pushed and ModiEli runs here with its own label, and they run again
            ' after End Select. 取消多选 then clears the selection for the 特格 type.
            Case 单元事件.删除特格
                选中组.编号.ForEach(Sub(x)
                                        Dim 序号 As Integer = 主参数.特殊格.FindIndex(Function(y) y.编号 = x)
                                        If 序号 >= 0 Then
                                            主参数.特殊格.RemoveAt(序号)
                                        End If
                                    End Sub)
                主面板.特殊格 = 主参数.特殊格
                主面板.ModiEli("单元事件.删除特格", True)
                取消多选(0, 事件内容.类型.特格)
            ' Empties the whole 特殊格 list, not only the selected cells. The common tail then pushes
            ' the empty list.
            Case 单元事件.空笔势
                主参数.特殊格.Clear()
            ' Acts on the first selected number only. The Count check avoids indexing an empty
            ' selection.
            Case 单元事件.清理
                If 选中组.编号.Count > 0 Then
                    主面板.清理组特格(选中组.编号(0))
                End If
            Case 单元事件.笔势色
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.散点色
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.边距
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.旋转
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
            Case 单元事件.间距
                Dim 样式 As 特格 = JsonConvert.DeserializeObject(Of 特格)(内容.信息)
                选中组.编号.ForEach(Sub(x)
                                    End Sub)
        End Select
        主面板.特殊格 = 主参数.特殊格
        主面板.ModiEli(指令.ToString & ">>>文特格设置_返回指令", True)
    End Sub
#End Region
#Region "模块设置返回数据"
    ''' <summary>
    ''' Runs only while the module panel is visible. The row travels as a JSON string inside an
    ''' 操作记录, with the operation name, row number and target. The 请求 passes its result to MK_数据执行
    ''' rather than returning it here.
    ''' </summary>
    Private Sub 模块设置_返回数据(行 As 行, 对 As 操作对象, 提示 As String)
        If 模块设置.Visibility = Visibility.Visible Then

            Dim 操作 As New 操作记录
            操作.操作 = "模块设置_返回数据"
            操作.编号 = 行.编号
            操作.目标 = 对
            操作.数据 = JsonConvert.SerializeObject(行)
            Dim 请求 As New 请求
            ' Each call creates a new 请求 and attaches the handler to that instance only.
            AddHandler 请求.数据执行, AddressOf MK_数据执行
            请求.执行(操作)
        End If

    End Sub

    ''' <summary>
    ''' When 可以 is False nothing is applied. Otherwise the returned JSON is deserialized into a new
    ''' 行 and applied with the target the request gives back.
    ''' </summary>
    Private Sub MK_数据执行(可以 As Boolean, 数据 As String, 目标 As 操作对象)
        If 可以 Then
            Dim 行 As 行 = JsonConvert.DeserializeObject(Of 行)(数据)
            模块更新(行, 目标)

        End If
    End Sub
    ''' <summary>
    ''' Finds the module by row number, sets the page count from the content mode, then records the
    ''' page, redraws the module and refreshes the module list, in that order.
    ''' </summary>
    Private Sub 模块更新(行 As 行, 对 As 操作对象)
        Dim 模块序号 As Integer = 主参数.模组.控件库.FindIndex(Function(x) x.编号 = 行.编号)
        ' For page-type extensions the row takes the pager's current page. This happens before the
        ' lookup result is checked, so it is done even when no module matches.
        If 行.扩展.类型 = 页码扩展.扩展类型.页 Then
            行.扩展.该页 = 翻页器.当前页
        End If
        ' A row whose 编号 is not in 控件库 gets no page record and no redraw.
        If 模块序号 >= 0 Then
            ' 常规 mode, and any mode not listed, keeps a single page.
            Dim 页数 As Integer = 1
            Select Case 行.扩展.模式
                Case 页码扩展.内容模式.常规
                    页数 = 1
                ' Ceiling of content length over 长度. For example, 25 characters with 长度 10 give
                ' Int(2.5) = 2, and 25 Mod 10 = 5 is not zero, so one more page: 3.
                Case 页码扩展.内容模式.最多
                    页数 = Int(行.内容.Length / 行.长度) + IIf(行.内容.Length Mod 行.长度 = 0, 0, 1)
                ' Ceiling of content length over 长度 × 行列.总数. For example, 25 characters with 长度 5
                ' and 总数 2 give Int(2.5) = 2, and 25 Mod 10 = 5 adds one: 3 pages.
                Case 页码扩展.内容模式.循环
                    页数 = Int(行.内容.Length / 行.长度 / 行.行列.总数) + IIf(行.内容.Length Mod (行.长度 * 行.行列.总数) = 0, 0, 1)

            End Select
            ' The page record always starts at 起始 0 and is registered through 新的总页 before 主面板.修模块
            ' redraws the module with the updated row.
            Dim 当页 As New 页 With {.编号 = 行.编号, .起始 = 0, .页数 = 页数}
            新的总页(当页)
            主面板.修模块(行, 对, "")
            软件操作技巧.刷新列表(主参数.模组, 行.编号)
        End If
    End Sub




#End Region

#Region "文字格设置返回指令"
    ''' <summary>
    ''' Works like the module handler: it runs only while 文字格设置 is visible, sends the row as JSON
    ''' under the label 文字格设置_返回数据全局加载, and receives the result in QQ_数据执行.
    ''' </summary>
    Private Sub 文字格设置_返回数据(行 As 行, 对 As 操作对象, 提示 As String)
        If 文字格设置.Visibility = Visibility.Visible Then

            Dim 操作 As New 操作记录
            操作.操作 = "文字格设置_返回数据全局加载"
            操作.编号 = 行.编号
            操作.目标 = 对
            操作.数据 = JsonConvert.SerializeObject(行)
            ' A new request per call, with its own handler, as in 模块设置_返回数据.
            Dim 请求 As New 请求
            AddHandler 请求.数据执行, AddressOf QQ_数据执行
            请求.执行(操作)
        End If

    End Sub

    ''' <summary>
    ''' Applies the row only when 可以 is True. The row is rebuilt from the JSON the request returns
    ''' and passed with the returned target to 文字格操作.
    ''' </summary>
    Private Sub QQ_数据执行(可以 As Boolean, 数据 As String, 目标 As 操作对象)
        If 可以 Then
            Dim 行 As 行 = JsonConvert.DeserializeObject(Of 行)(数据)
            文字格操作(行, 目标)

        End If
    End Sub

#End Region

End Class
