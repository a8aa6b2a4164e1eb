' Queues page, view-size, offset and panel refreshes onto the WPF application dispatcher at
' SystemIdle priority, and edits the special-cell list 主参数.特殊格 one cell number at a time. Each
' cell setter finds the first 特格 with a matching 编号, overwrites only the fields that define its
' new content type, and returns. If there is no match, it appends a new 特格 with fresh defaults
' such as the grid style. Fields a setter does not touch, such as font or lock, keep their earlier
' values on an existing entry.
Imports FenmetraPanel.模板.基本格式
Imports FenmetraPanel.模板
Imports FenmetraPanel
Imports ZitieControl
Imports FenmetraControls
Imports System.Windows
Imports System.Windows.Threading
Imports CyvoTo
Imports System.Net.Sockets
Imports System.Windows.Media.Animation
Partial Public Class MainWindow
    Inherits WindowBase

    ''' <summary>
    ''' The state argument is ignored, which lets this method serve as a one-argument callback; it
    ''' only defers to SetPageIdle.
    ''' </summary>
    Private Sub SetPageLater(state As Object)
        SetPageIdle()
    End Sub

    Private Sub SetPageIdle()
        ' BeginInvoke returns at once, and SystemIdle runs SetPage on the UI thread only after
        ' higher-priority work. Each call queues a separate SetPage.
        Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetPage()))
    End Sub

    Private Sub SetViewSizeIdle()
        Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetViewSize()))
    End Sub

    Private Sub SetWeiyiIdle()
        Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() SetWeiyi()))
    End Sub

    Private Sub ModiLTGIdle()
        Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() 主容器.ModiLTG()))
    End Sub

    ''' <summary>
    ''' The 方格 grid is set after the branch, so unlike most setters it also replaces the grid of an
    ''' existing entry.
    ''' </summary>
    Private Sub 设控笔格(D As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = D)
        If b IsNot Nothing Then
            b.文字 = 控笔.名称
            b.状态 = 内容类型.控笔
        Else
            b = New 特格 With {.编号 = D, .状态 = 内容类型.控笔, .文字 = 控笔.名称}
            主参数.特殊格.Add(b)
        End If
        b.格子 = "方格"
    End Sub

    Private Sub ModiEliLater(state As Object)
        ModiEliIdle()
    End Sub

    Private Sub ModiEliIdle()
        ' 主面板() is evaluated when the queued action runs, not when it is queued.
        Application.Current.Dispatcher.BeginInvoke(DispatcherPriority.SystemIdle, New Action(Sub() 主面板().ModiEli("", True)))
    End Sub

    ''' <summary>
    ''' An existing entry only switches to 空白 and keeps its lock and grid; a new entry starts locked
    ''' with the default grid.
    ''' </summary>
    Private Sub 设空白格(D As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = D)
        If b IsNot Nothing Then
            b.状态 = 内容类型.空白
            Return
        End If
        主参数.特殊格.Add(New 特格 With {.编号 = D, .状态 = 内容类型.空白, .锁定 = 锁定状态.锁定, .格子 = "默认格"})
    End Sub

    ''' <summary>
    ''' This removes the first entry with number D; if none matches, Find yields Nothing, and that
    ''' is what Remove receives.
    ''' </summary>
    Private Sub 删除特格(D As Long)
        主参数.特殊格.Remove(主参数.特殊格.Find(Function(t) t.编号 = D))
    End Sub

    ''' <summary>
    ''' The number and font come from the given 单元, so the font follows the source cell on both
    ''' paths.
    ''' </summary>
    Private Sub 设文字格(D As 单元)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = D.编号)
        If b IsNot Nothing Then
            b.状态 = 内容类型.文字
            b.字体 = D.字体
            Return
        End If
        b = New 特格 With {.编号 = D.编号, .状态 = 内容类型.文字, .字体 = D.字体, .格子 = "默认格"}
        主参数.特殊格.Add(b)
    End Sub

    Private Sub 设笔顺格(BH As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = BH)
        If b IsNot Nothing Then
            b.状态 = 内容类型.笔顺
            b.字号 = 49.99
            b.事件 = 单元事件.笔顺
            Return
        End If
        主参数.特殊格.Add(New 特格 With {.编号 = BH, .状态 = 内容类型.笔顺, .事件 = 单元事件.笔顺, .字号 = 49.99, .格子 = "默认格"})
    End Sub

    ''' <summary>
    ''' Both paths set the 控笔 event with DLineS's straight-line kind; only new entries get the 方格
    ''' grid.
    ''' </summary>
    Private Sub 设控笔事件格(BH As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = BH)
        If b IsNot Nothing Then
            b.状态 = 内容类型.控笔
            b.事件 = 单元事件.控笔
            b.控类 = DLineS.类型.直线
            Return
        End If
        主参数.特殊格.Add(New 特格 With {.编号 = BH, .状态 = 内容类型.控笔, .事件 = 单元事件.控笔, .控类 = DLineS.类型.直线, .格子 = "方格"})
    End Sub

    Private Sub 设笔画格(BH As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = BH)
        If b IsNot Nothing Then
            b.状态 = 内容类型.笔画
            b.事件 = 单元事件.笔画
            Return
        End If
        主参数.特殊格.Add(New 特格 With {.编号 = BH, .状态 = 内容类型.笔画, .事件 = 单元事件.笔画, .格子 = "默认格"})
    End Sub

    Private Sub 设文字事件格(BH As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = BH)
        If b IsNot Nothing Then
            b.状态 = 内容类型.文字
            b.事件 = 单元事件.文字
            Return
        End If
        主参数.特殊格.Add(New 特格 With {.编号 = BH, .状态 = 内容类型.文字, .事件 = 单元事件.文字, .格子 = "默认格"})
    End Sub

    ''' <summary>
    ''' Both paths unlock the cell and set a black brush, 字透 100 and size 49.99. 笔划.落笔 = 100 is set
    ''' only on a new entry.
    ''' </summary>
    Private Sub 设描红格(BH As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = BH)
        If b IsNot Nothing Then
            b.锁定 = 锁定状态.解锁
            b.状态 = 内容类型.描红
            b.字号 = 49.99
            b.字色 = 颜色.黑色笔刷
            b.字透 = 100
            Return
        End If
        b = New 特格 With {.编号 = BH, .锁定 = 锁定状态.解锁, .字号 = 49.99, .字色 = 颜色.黑色笔刷, .字透 = 100, .格子 = "默认格", .状态 = 内容类型.描红}
        b.笔划.落笔 = 100
        主参数.特殊格.Add(b)
    End Sub

    Private Sub 设实心描红格(BH As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = BH)
        If b IsNot Nothing Then
            b.锁定 = 锁定状态.锁定
            b.状态 = 内容类型.描红
            b.字色 = 颜色.可调笔刷
            b.字样 = 实心字样.实心
            b.字号 = 49.99
            b.字透 = 101
            Return
        End If
        ' A new solid entry takes its size from 主参数.Fsize and the default font, whereas the update
        ' path fixes the size at 49.99 and leaves the font alone.
        b = New 特格 With {.字体 = 字库.默认字体, .字号 = 主参数.Fsize, .格子 = "默认格", .字色 = 颜色.可调笔刷, .编号 = BH, .锁定 = 锁定状态.锁定, .状态 = 内容类型.描红, .字样 = 实心字样.实心, .字透 = 101}
        b.笔划.落笔 = 100
        主参数.特殊格.Add(b)
    End Sub

    Private Sub 设空心描红格(BH As Long)
        Dim b As 特格 = 主参数.特殊格.Find(Function(t) t.编号 = BH)
        If b IsNot Nothing Then
            b.字样 = 实心字样.空心
            b.锁定 = 锁定状态.锁定
            b.状态 = 内容类型.描红
            b.字号 = 49.99
            b.字色 = 颜色.可调笔刷
            b.字透 = 101
            Return
        End If
        ' A new hollow entry also gets the default font and event 无; the update path leaves font
        ' and event unchanged.
        b = New 特格 With {.编号 = BH, .字样 = 实心字样.空心, .字号 = 49.99, .状态 = 内容类型.描红, .事件 = 单元事件.无, .字体 = 字库.默认字体, .格子 = "默认格", .字色 = 颜色.描红笔刷, .字透 = 50, .锁定 = 锁定状态.锁定}
        主参数.特殊格.Add(b)
    End Sub
End Class
