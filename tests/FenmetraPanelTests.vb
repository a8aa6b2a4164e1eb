Imports System.Threading
Imports FenmetraPanel

Public Class FenmetraPanelTests
    ''' <summary>
    ''' Builds a combined 编号 from a page and a group number, with the other two parts fixed at 1 and
    ''' 0.
    ''' </summary>
    Private Shared Function 码(页 As Integer, 组 As Integer) As Long
        Return New 数据.编号(页, 组, 1, 0).合成
    End Function

    <Fact>
    Public Sub 请求_只有最新的一次放行()
        ' One signal is expected per request, so the wait below succeeds only once each of the
        ' three requests has raised 数据执行.
        Dim 结果 As New List(Of String), 完 As New CountdownEvent(3)
        Dim 发 = Sub(操作 As String, 编号 As Long, 数据 As String)
                    ' All three requests are issued well within this 300 delay, so the later "设置"
                    ' request for 编号 7 arrives while the first is still waiting.
                    Dim q As New 全局.请求 With {.延时 = 300}
                    AddHandler q.数据执行, Sub(可以, d, 目标)
                                            SyncLock 结果
                                                结果.Add(d & "=" & 可以)
                                            End SyncLock
                                            完.Signal()
                                        End Sub
                    q.执行(New 全局.操作记录 With {.操作 = 操作, .编号 = 编号, .数据 = 数据})
                End Sub
        ' From a thread without a synchronization context: the events come on the requests' threads.
        Tasks.Task.Run(Sub()
                           发("设置", 7, "旧")
                           发("设置", 8, "别的")
                           发("设置", 7, "新")
                       End Sub).Wait()
        Assert.True(完.Wait(5000))
        结果.Sort()
        ' Sorting makes the check independent of thread order. Only the older request for 编号 7 is
        ' refused, and 编号 8 passes because its 编号 differs.
        Assert.Equal({"别的=True", "新=True", "旧=False"}, 结果.ToArray)
    End Sub

    <Fact>
    Public Sub 页码_最大页取各模块所及的最高页()
        Dim p As New 页码
        Assert.Equal(0, p.最大页())
        ' A module on page 3 spanning 2 pages reaches page 3 + 2 - 1 = 4.
        Assert.Equal(4, p.最大页(New 页 With {.编号 = 码(3, 1), .页数 = 2}))
        Assert.Equal(4, p.最大页(New 页 With {.编号 = 码(1, 2), .页数 = 1}))
        ' The same module again replaces its earlier span.
        Assert.Equal(3, p.最大页(New 页 With {.编号 = 码(3, 1), .页数 = 1}))
    End Sub

    <Fact>
    Public Sub 模组_最大页取控件所在的最高页()
        Dim m As New 模组
        Assert.Equal(0, m.最大页())
        m.控件库.Add(New 模板.控件 With {.编号 = 码(2, 1)})
        m.控件库.Add(New 模板.控件 With {.编号 = 码(5, 3)})
        ' The highest page among the controls, 2 and 5, is 5.
        Assert.Equal(5, m.最大页())
    End Sub
End Class
