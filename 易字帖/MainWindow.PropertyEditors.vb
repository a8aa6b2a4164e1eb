' Switches the window's property area between its settings editors and keeps their page counts in
' step with the pager. 属性全隐 lays out the two grid rows, adds an editor to 属性区 and hooks its events
' the first time it is requested, then shows that one editor and hides the others. 当前属性 records
' the editor shown last, and the refresh paths read it to decide what to reload. 更新属性 pushes the
' pager's totals into the stroke-order, character-grid and module editors and reloads them.
Imports System.Drawing.Drawing2D
Imports System.Windows.Ink
Imports Microsoft.Win32
Imports Newtonsoft.Json
Imports System.Data.OleDb
Imports FenmetraPanel
Imports FenmetraPanel.模板
Imports System.Windows.Threading
Imports System.Management
Imports ZitieControl

Partial Public Class MainWindow
    Inherits FenmetraControls.WindowBase



    ''' <summary>
    ''' Shows the editor chosen by 类型 and hides the rest. The default value 隐藏 makes a call with no
    ''' arguments hide every editor. A kind that has no case of its own refreshes the character-grid
    ''' editor when that is the current one. When Kid is positive, the tips list is refreshed
    ''' afterwards whichever branch ran.
    ''' </summary>
    Private Sub 属性全隐(Optional 类型 As 属性类型 = 属性类型.隐藏, Optional 提示 As String = "", Optional Kid As Long = 0)
        ' The bottom row always gets ProsHeight first. The top row gets what is left of ProBox
        ' minus a 5-unit gap. For example, ActualHeight 600 and ProsHeight 200 give 395. With
        ' ActualHeight 150 the value would be -55, so it is clamped to 0, because a GridLength
        ' cannot be negative.
        GpBoot.Height = New GridLength(ProsHeight)
        Dim 上高度 As Single = ProBox.ActualHeight - ProsHeight - 5
        GpTop.Height = New GridLength(Math.Max(0, 上高度))
        笔顺格设置.延时 = 延时
        Select Case 类型
            Case 属性类型.配置文件
                Try
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden
                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden

                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    ' 已加载 makes sure the handlers are attached and the editor is added to 属性区 only
                    ' once. Calling this again for the same kind just toggles visibility, with no
                    ' duplicate handlers or children. This case hides the other editors before the
                    ' add, not after.
                    If 全局设置.已加载 = False Then
                        AddHandler 全局设置.返回数据, AddressOf 全局设置_返回数据
                        AddHandler 全局设置.返回指令, AddressOf 全局设置_返回指令
                        全局设置.已加载 = True
                        属性区.Children.Add(全局设置)

                    End If
                    当前属性 = 类型
                    全局设置.Visibility = Visibility.Visible
                Catch ex As Exception

                End Try
            ' The character-grid editor is the only per-item editor here that hooks both 返回数据 and
            ' 返回指令. Its 返回指令 goes to 文字格设置_返回指令 below.
            Case 属性类型.文字格
                Try
                    If 文字格设置.已加载 = False Then
                        AddHandler 文字格设置.返回数据, AddressOf 文字格设置_返回数据
                        AddHandler 文字格设置.返回指令, AddressOf 文字格设置_返回指令
                        文字格设置.已加载 = True
                        属性区.Children.Add(文字格设置)

                    End If
                    文字格设置.Visibility = Visibility.Visible
                    文特格设置.Visibility = Visibility.Hidden

                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden

                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden

                    当前属性 = 类型
                Catch ex As Exception

                End Try
            Case 属性类型.模块
                Try

                    ' The module editor hooks only 返回数据. It is not given the 模块 flag that the
                    ' other item editors set on first load.
                    If 模块设置.已加载 = False Then
                        AddHandler 模块设置.返回数据, AddressOf 模块设置_返回数据
                        模块设置.已加载 = True
                        属性区.Children.Add(模块设置)

                    End If
                    当前属性 = 类型
                    模块设置.Visibility = Visibility.Visible
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden

                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden

                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden

                Catch ex As Exception

                End Try
            Case 属性类型.文特格
                Try
                    ' This editor hooks only 返回指令, so it sends commands back but no data.
                    If 文特格设置.已加载 = False Then
                        AddHandler 文特格设置.返回指令, AddressOf 文特格设置_返回指令
                        文特格设置.已加载 = True
                        属性区.Children.Add(文特格设置)
                    End If
                    当前属性 = 类型
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Visible

                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden

                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden
                    ' When nothing is selected, the layout set at the top is overridden. The top
                    ' row takes the whole of ProBox minus the 5-unit gap and the bottom row
                    ' collapses to 0.
                    If 选中组.编号.Count <= 0 Then
                        GpTop.Height = New GridLength(ProBox.ActualHeight - 5)
                        GpBoot.Height = New GridLength(0)
                    End If

                Catch ex As Exception

                End Try
            Case 属性类型.笔顺格
                Try

                    ' Like the line-frame, shape, image, text and vector editors, this editor gets
                    ' 模块 = False once, on first load, before it joins 属性区.
                    If 笔顺格设置.已加载 = False Then
                        AddHandler 笔顺格设置.返回数据, AddressOf 笔顺格设置_返回数据
                        笔顺格设置.已加载 = True
                        笔顺格设置.模块 = False
                        属性区.Children.Add(笔顺格设置)
                    End If
                    当前属性 = 类型
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden

                    笔顺格设置.Visibility = Visibility.Visible
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden

                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden

                Catch ex As Exception

                End Try
            Case 属性类型.线框
                Try

                    ' The first-load pattern is the same as for the stroke-order editor: hook
                    ' 返回数据, mark it loaded, clear 模块, add it to the panel.
                    If 线框设置.已加载 = False Then
                        AddHandler 线框设置.返回数据, AddressOf 线框设置_返回数据
                        线框设置.已加载 = True
                        线框设置.模块 = False
                        属性区.Children.Add(线框设置)
                    End If
                    当前属性 = 类型
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden
                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Visible
                    图片设置.Visibility = Visibility.Hidden

                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden

                Catch ex As Exception

                End Try
            Case 属性类型.图形
                Try

                    ' The first-load pattern is the same, and only the shape editor ends up
                    ' visible.
                    If 图形设置.已加载 = False Then
                        AddHandler 图形设置.返回数据, AddressOf 图形设置_返回数据
                        图形设置.已加载 = True
                        图形设置.模块 = False
                        属性区.Children.Add(图形设置)
                    End If
                    当前属性 = 类型
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden
                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden
                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Visible

                    全局设置.Visibility = Visibility.Hidden

                Catch ex As Exception

                End Try
            Case 属性类型.图片
                Try
                    ' The first-load pattern is the same, and only the image editor ends up
                    ' visible.
                    If 图片设置.已加载 = False Then
                        AddHandler 图片设置.返回数据, AddressOf 图片设置_返回数据
                        图片设置.已加载 = True
                        图片设置.模块 = False
                        属性区.Children.Add(图片设置)
                    End If
                    当前属性 = 类型
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden
                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Visible

                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden
                Catch ex As Exception

                End Try
            Case 属性类型.文字
                Try
                    ' The first-load pattern is the same, and only the text editor ends up
                    ' visible.
                    If 文字设置.已加载 = False Then
                        AddHandler 文字设置.返回数据, AddressOf 文字设置_返回数据
                        文字设置.已加载 = True
                        文字设置.模块 = False
                        属性区.Children.Add(文字设置)
                    End If
                    当前属性 = 类型
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden
                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden

                    文字设置.Visibility = Visibility.Visible
                    矢画图设置.Visibility = Visibility.Hidden
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden

                Catch ex As Exception

                End Try
            Case 属性类型.矢画图
                Try
                    ' The first-load pattern is the same, and only the vector-drawing editor ends
                    ' up visible.
                    If 矢画图设置.已加载 = False Then
                        AddHandler 矢画图设置.返回数据, AddressOf 矢画图设置_返回数据
                        矢画图设置.已加载 = True
                        矢画图设置.模块 = False
                        属性区.Children.Add(矢画图设置)
                    End If
                    当前属性 = 类型
                    文字格设置.Visibility = Visibility.Hidden
                    文特格设置.Visibility = Visibility.Hidden
                    笔顺格设置.Visibility = Visibility.Hidden
                    线框设置.Visibility = Visibility.Hidden
                    图片设置.Visibility = Visibility.Hidden
                    文字设置.Visibility = Visibility.Hidden
                    矢画图设置.Visibility = Visibility.Visible
                    模块设置.Visibility = Visibility.Hidden
                    图形设置.Visibility = Visibility.Hidden
                    全局设置.Visibility = Visibility.Hidden
                Catch ex As Exception

                End Try
            ' This case hides everything but leaves 当前属性 unchanged. A later refresh through Case
            ' Else can still act on the editor that was last shown.
            Case 属性类型.隐藏
                文字格设置.Visibility = Visibility.Hidden
                文特格设置.Visibility = Visibility.Hidden
                笔顺格设置.Visibility = Visibility.Hidden
                线框设置.Visibility = Visibility.Hidden
                图片设置.Visibility = Visibility.Hidden
                文字设置.Visibility = Visibility.Hidden
                矢画图设置.Visibility = Visibility.Hidden
                模块设置.Visibility = Visibility.Hidden
                图形设置.Visibility = Visibility.Hidden
                全局设置.Visibility = Visibility.Hidden
            ' Any other kind changes no visibility and leaves 当前属性 as it is. It only refreshes the
            ' character-grid editor with the pager's total and current page, and only if that
            ' editor is the current one.
            Case Else
                Select Case 当前属性
                    Case 属性类型.文字格
                        文字格设置.行.扩展.总页.总页 = 翻页器.总页数
                        文字格设置.行.扩展.总页.当前 = 翻页器.当前页
                        ' The reload is queued at SystemIdle, so it runs after pending layout and
                        ' input work on the dispatcher. It does not run inside this call.
                        Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.SystemIdle, New Action(Sub()
                                                                                                                         文字格设置.重载(True)

                                                                                                                     End Sub))
                End Select
        End Select
        ' Runs after whichever branch was taken, using the module parameters from 主参数. A Kid of 0
        ' or less skips the refresh.
        If Kid > 0 Then
            软件操作技巧.刷新列表(主参数.模组, Kid)
        End If
    End Sub
    ''' <summary>
    ''' Copies the pager's total and current page into three editors and reloads them. The
    ''' stroke-order and module editors reload at once. The character-grid editor's reload is
    ''' deferred.
    ''' </summary>
    Private Sub 更新属性()
        笔顺格设置.行.扩展.总页.总页 = 翻页器.总页数
        笔顺格设置.行.扩展.总页.当前 = 翻页器.当前页
        笔顺格设置.重载()
        文字格设置.行.扩展.总页.总页 = 翻页器.总页数
        文字格设置.行.扩展.总页.当前 = 翻页器.当前页
        ' Queued at SystemIdle, so the character-grid reload with True runs after this method
        ' returns. The module editor below is therefore updated first.
        Me.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.SystemIdle, New Action(Sub()
                                                                                                         文字格设置.重载(True)

                                                                                                     End Sub))
        模块设置.行.扩展.总页.总页 = 翻页器.总页数
        模块设置.行.扩展.总页.当前 = 翻页器.当前页
        模块设置.重载()
    End Sub

    ''' <summary>
    ''' Routes through the 隐藏 case of 属性全隐. Every editor is hidden, the row layout is reset, and
    ''' 当前属性 is left as it was.
    ''' </summary>
    Private Sub 隐藏属性区(Optional 提示 As String = "")
        属性全隐(属性类型.隐藏)
    End Sub

    ''' <summary>
    ''' Handles the character-grid editor's command event by passing the command text to 提示, with
    ''' 1000 as the second argument.
    ''' </summary>
    Private Sub 文字格设置_返回指令(指令 As String, 编号 As Long)
        提示(指令, 1000)
    End Sub


End Class
