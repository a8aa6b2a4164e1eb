' Stands in for the maker's FenmetraPanel 全局: the operation record, the delayed request that
' lets only the newest of a burst of changes through, and the multi-selection's reset.
Imports System.Threading

Public Module 全局

    ''' <summary>Clears the page's multi-selection; the stand-in page keeps none of its own.</summary>
    Public Sub 取消多选()
    End Sub

    Public Class 操作记录
        Public Property 操作 As String = ""
        Public Property 编号 As Long
        Public Property 目标 As 操作对象
        Public Property 数据 As String = ""
    End Class

    ''' <summary>
    ''' A delayed request: after 延时 ms it raises 数据执行 with True and the record's 数据 and 目标
    ''' if no newer request with the same 操作 and 编号 came meanwhile (from this or any other
    ''' instance), else with False.
    ''' </summary>
    Public Class 请求
        Public Event 数据执行(可以 As Boolean, 数据 As String, 目标 As 操作对象)
        Public Property CZ As New 操作记录
        Public Property 延时 As Integer = 300

        Private Shared ReadOnly 最新 As New Dictionary(Of String, Long)
        Private Shared 序 As Long

        ''' <summary>Runs CZ on the calling thread (callers start it on a thread of their own).</summary>
        Public Sub 执行()
            Dim c = CZ
            等待(c, 登记(c), Nothing)
        End Sub

        ''' <summary>Runs 记录 on a thread of its own; 数据执行 comes back on the caller's
        ''' synchronization context (the window's thread), where there is one.</summary>
        Public Sub 执行(记录 As 操作记录)
            CZ = 记录
            Dim n = 登记(记录), ctx = SynchronizationContext.Current
            Dim t As New Thread(Sub() 等待(记录, n, ctx)) With {.IsBackground = True}
            t.Start()
        End Sub

        Private Shared Function 键(c As 操作记录) As String
            Return c.操作 & "|" & c.编号
        End Function

        Private Shared Function 登记(c As 操作记录) As Long
            SyncLock 最新
                序 += 1
                最新(键(c)) = 序
                Return 序
            End SyncLock
        End Function

        Private Sub 等待(c As 操作记录, n As Long, ctx As SynchronizationContext)
            Thread.Sleep(Math.Max(0, 延时))
            Dim 可以 As Boolean, v As Long
            SyncLock 最新
                可以 = 最新.TryGetValue(键(c), v) AndAlso v = n
                If 可以 Then 最新.Remove(键(c))
            End SyncLock
            If ctx Is Nothing Then
                RaiseEvent 数据执行(可以, c.数据, c.目标)
            Else
                ctx.Post(Sub(o) RaiseEvent 数据执行(可以, c.数据, c.目标), Nothing)
            End If
        End Sub
    End Class
End Module
