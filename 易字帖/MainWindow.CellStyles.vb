' Keeps 主参数.特殊格, a list of override entries keyed by a numeric code (编号), and edits it for single
' codes. Almost every method is an upsert: it finds the entry with that code and changes only one
' or two fields, or else appends a new 特格 with just those fields set. The brush helpers also fill
' font, size, colour and lock on new entries, while the removal helpers drop the whole entry.
' SetPageLater queues SetPage on the dispatcher so that a batch of these edits finishes before the
' page is rebuilt. The filter functions pick entries on the current page or for the first code of
' the selected group.
Imports FenmetraPanel
Imports FenmetraPanel.模板
Imports CyvoTo
Imports FenmetraControls
Imports ZitieControl

Partial Public Class MainWindow
    Inherits WindowBase
    Implements System.Windows.Markup.IComponentConnector

    ''' <summary>
    ''' An existing entry only gets new 字样 and 事件, so its font, colour, size and transparency stay
    ''' as they were. A new entry takes 状态 and size from 主参数 and transparency 50.
    ''' </summary>
    Private Sub 设描红刷子格(ByVal BH As Long)
        Dim 原格 = 主参数.特殊格.Find(Function(x) x.编号 = BH)
        If 原格 IsNot Nothing Then
            原格.字样 = 实心字样.描红格
            原格.事件 = 单元事件.描红刷子
        Else

            Dim 新格 As New 特格 With {
                .字样 = 实心字样.描红格,
                .状态 = 主参数.元素,
                .事件 = 单元事件.描红刷子,
                .字体 = FenmetraPanel.模板.字库.默认字体,
                .字号 = 主参数.Fsize,
                .格子 = "默认格",
                .字色 = 颜色.描红笔刷,
                .字透 = 50,
                .编号 = BH,
                .锁定 = FenmetraPanel.模板.锁定状态.默认
            }
            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Same as the 描红 helper except for 字样 and 事件, and new entries get the same colour and
    ''' transparency 50.
    ''' </summary>
    Private Sub 设描黄刷子格(ByVal BH As Long)
        Dim 原格 = 主参数.特殊格.Find(Function(x) x.编号 = BH)
        If 原格 IsNot Nothing Then
            原格.字样 = 实心字样.描黄格
            原格.事件 = 单元事件.描黄刷子
        Else
            Dim 新格 As New 特格 With {
                .字样 = 实心字样.描黄格,
                .状态 = 主参数.元素,
                .事件 = 单元事件.描黄刷子,
                .字体 = FenmetraPanel.模板.字库.默认字体,
                .字号 = 主参数.Fsize,
                .格子 = "默认格",
                .字色 = 颜色.描红笔刷,
                .字透 = 50,
                .编号 = BH,
                .锁定 = FenmetraPanel.模板.锁定状态.默认
            }

            主参数.特殊格.Add(新格)
        End If
    End Sub
    Private Sub 设填空刷子格(ByVal BH As Long)
        Dim 原格 = 主参数.特殊格.Find(Function(x) x.编号 = BH)
        If 原格 IsNot Nothing Then
            原格.字样 = 实心字样.填空格
            原格.事件 = 单元事件.填空刷子
        Else

            ' Unlike the other two brush helpers, a new entry here sets no 状态 or 字透, so those keep
            ' 特格's defaults.
            Dim 新格 As New 特格 With {
                .字样 = 实心字样.填空格,
                 .事件 = 单元事件.填空刷子,
                 .字体 = FenmetraPanel.模板.字库.默认字体,
                 .字号 = 主参数.Fsize,
                 .格子 = "默认格",
                 .字色 = 颜色.描红笔刷,
                 .编号 = BH,
                 .锁定 = FenmetraPanel.模板.锁定状态.默认
             }

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' An existing entry is reset more fully than in the other helpers: 状态 goes back to normal
    ''' content, 事件 is copied from 主参数.事件, and 落笔 is zeroed.
    ''' </summary>
    Private Sub 设边左边界格(ByVal BH As Long)
        Dim 原格 = 主参数.特殊格.Find(Function(x) x.编号 = BH)
        If 原格 IsNot Nothing Then
            原格.状态 = 内容类型.正常内容
            原格.字样 = 实心字样.边左边界
            原格.事件 = 主参数.事件
            原格.笔划.落笔 = 0
        Else

            ' 落笔 sits on the nested 笔划 object, so it is set after the initializer rather than
            ' inside it.
            Dim 新格 As New 特格 With {
                .状态 = 内容类型.正常内容,
                .字样 = 实心字样.边左边界,
                .事件 = 主参数.事件,
                .编号 = BH,
                .格子 = "默认格",
                .锁定 = FenmetraPanel.模板.锁定状态.默认
            }
            新格.笔划.落笔 = 0
            主参数.特殊格.Add(新格)
        End If
    End Sub

    ''' <summary>
    ''' Find returns the first match only. Since the upsert helpers add a code only when none is
    ''' found, there is normally at most one match.
    ''' </summary>
    Private Sub Remove特殊格(ByVal BH As Long)

        Dim 原格 = 主参数.特殊格.Find(Function(x) x.编号 = BH)
        If 原格 IsNot Nothing Then
            主参数.特殊格.Remove(原格)
        End If

    End Sub

    ''' <summary>
    ''' The state argument is ignored; this only forwards to the deferred refresh.
    ''' </summary>
    Private Sub OnSetPage(ByVal state As Object)
        SetPageLater()
    End Sub

    '进入区块会回连太快。导致撤消重做，无法完全同步进行。
    '设置结束后，再一起升级同步
    Private Sub SetPageLater()
        ' BeginInvoke returns at once, so edits to 特殊格 made later in the same dispatcher turn are
        ' still seen by SetPage. Each call queues its own SetPage run.
        System.Windows.Application.Current.Dispatcher.BeginInvoke(System.Windows.Threading.DispatcherPriority.SystemIdle, New System.Action(Sub()
                                                                                                                                      SetPage()
                                                                                                                                  End Sub))

    End Sub

    ''' <summary>
    ''' Besides 状态 and 事件, this also sets 控类 to 叠加. Show虚线 sets the same 状态 but leaves 事件 and 控类
    ''' alone.
    ''' </summary>
    Private Sub 设退格擦除格(ByVal BH As Long)
        Dim 原格 = 主参数.特殊格.Find(Function(x) x.编号 = BH)
        If 原格 IsNot Nothing Then
            原格.状态 = 内容类型.退格画字
            原格.事件 = 单元事件.退格擦除
            原格.控类 = DLineS.类型.叠加
        Else
            Dim 新格 As New 特格 With {.编号 = BH, .状态 = 内容类型.退格画字, .事件 = 单元事件.退格擦除, .控类 = DLineS.类型.叠加}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Splits the entry's code with 分解 and keeps it only when the page part equals the pager's
    ''' current page.
    ''' </summary>
    Private Function haveAnswer_filter_BH(ByVal x As 特格) As Boolean
        Dim 码 As New 数据.编号
        码.分解(x.编号)
        If 码.页 = Me.翻页器.当前页 Then Return True
        Return False
    End Function


    '更新

    Private Sub 复制特格到当前页(ByVal x As 特格)


        ' Rewrites the code onto the current page, then stores a copy of this entry whole under it
        ' (the source entry stays on its own page), replacing any entry with that code rather than updating single fields as the other
        ' helpers do.
        Dim 码 As New 数据.编号 : Dim BH = 码.新码(x.编号, Me.翻页器.当前页)
        ' The JSON round trip gives a deep copy, so the new entry shares no nested objects (such
        ' as 笔划) with the source. Only members that Newtonsoft serializes are carried over.
        Dim 副本 = Newtonsoft.Json.JsonConvert.DeserializeObject(Of 特格)(Newtonsoft.Json.JsonConvert.SerializeObject(x))
        副本.编号 = BH
        ' Replacing by index keeps the entry's place in the list instead of moving it to the end.
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = BH)
        If 序号 < 0 Then
            主参数.特殊格.Add(副本)
        Else

            主参数.特殊格(序号) = 副本
        End If
    End Sub
    '隐藏边界叠加
    Private Sub ClearEs(ByVal x As Long)
        ' Hides the boundary by changing 字样 only. The entry, and its 状态 and 事件, stay in place.
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            主参数.特殊格(序号).字样 = 实心字样.隐边界
            Return
        Else
            Dim 新格 As New 特格 With {.编号 = x, .字样 = 实心字样.隐边界}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    '顶上面的横线，坐标是ABC这样的形式
    Private Sub ShowShang横线(ByVal x As Long)
        ' Same upsert as ClearEs, but with the top-line 字样.
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            主参数.特殊格(序号).字样 = 实心字样.顶横线
            Return
        Else
            Dim 新格 As New 特格 With {.编号 = x, .字样 = 实心字样.顶横线}

            主参数.特殊格.Add(新格)
        End If
    End Sub

    '顶上的边界线
    Private Sub ShowShang部(ByVal x As Long)
        ' Same pattern, setting the 九边界 字样.
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            主参数.特殊格(序号).字样 = 实心字样.九边界
            Return
        Else
            Dim 新格 As New 特格 With {.编号 = x, .字样 = 实心字样.九边界}

            主参数.特殊格.Add(新格)
        End If


    End Sub

    ''' <summary>
    ''' Sets 字样 to 无 but keeps the entry, unlike 移除格状态, so any 状态 or 事件 override survives.
    ''' </summary>
    Private Sub Clear字样(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            主参数.特殊格(序号).字样 = 实心字样.无
            Return
        Else
            Dim 新格 As New 特格 With {.编号 = x, .字样 = 实心字样.无}

            主参数.特殊格.Add(新格)
        End If
    End Sub

    ''' <summary>
    ''' Only 字样 changes here. 设填空刷子格 also sets 事件 and font details.
    ''' </summary>
    Private Sub Show填空字样(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            主参数.特殊格(序号).字样 = 实心字样.填空格
            Return
        Else
            Dim 新格 As New 特格 With {.编号 = x, .字样 = 实心字样.填空格}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    '边框结束

    Private Function 单元组_filter_BH(ByVal x As 特格) As Boolean
        ' Matches only the first code of the selected group, so entries for the group's other
        ' codes are not picked.
        If x.编号 = Me.选中组.编号.First Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Sets two fields together: the 组左边界 overlay and the 第二声调 字样.
    ''' </summary>
    Private Sub showShang组(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .叠加 = 叠加形态.组左边界
                .字样 = 实心字样.第二声调
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .叠加 = 叠加形态.组左边界, .字样 = 实心字样.第二声调}
            主参数.特殊格.Add(新格)
        End If
    End Sub

    ''' <summary>
    ''' Same test as 单元组_filter_BH.
    ''' </summary>
    Private Function 单元组_filter_横(ByVal x As 特格) As Boolean
        If x.编号 = Me.选中组.编号.First Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Gives the 描红 字样 with the group overlay but leaves 事件 untouched, unlike 设描红刷子格.
    ''' </summary>
    Private Sub showShangX横(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .叠加 = 叠加形态.组左边界
                .字样 = 实心字样.描红格
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .叠加 = 叠加形态.组左边界, .字样 = 实心字样.描红格}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Same test as the other group filters.
    ''' </summary>
    Private Function 单元组_filter_左(ByVal x As 特格) As Boolean
        If x.编号 = Me.选中组.编号.First Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Only 字样 changes. 设边左边界格 also resets 状态, 事件 and 落笔.
    ''' </summary>
    Private Sub showShangX(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)

                .字样 = 实心字样.边左边界
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .字样 = 实心字样.边左边界}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' This and the following Show helpers change only 状态, so an entry's 字样, 叠加 and 事件 are kept.
    ''' </summary>
    Private Sub ShowCodes(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.显编
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.显编}

            主参数.特殊格.Add(新格)
        End If
    End Sub

    ''' <summary>
    ''' Sets 状态 to 空白.
    ''' </summary>
    Private Sub ShowX(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.空白
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.空白}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Sets 状态 to 擦除画.
    ''' </summary>
    Private Sub ShowSMXian(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.擦除画
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.擦除画}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Sets 状态 to 挖空版.
    ''' </summary>
    Private Sub ShowKXian(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.挖空版
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.挖空版}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Sets 状态 to 无内容 but keeps the entry, so its other overrides still apply.
    ''' </summary>
    Private Sub ShowClear(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.无内容
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.无内容}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Sets 状态 to 显星.
    ''' </summary>
    Private Sub ShowStar(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.显星
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.显星}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Sets 状态 to 正常内容. Other fields are untouched, unlike 设边左边界格.
    ''' </summary>
    Private Sub ShowContent(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.正常内容
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.正常内容}

            主参数.特殊格.Add(新格)
        End If
    End Sub

    Private Sub Show虚线(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.退格画字
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.退格画字}

            主参数.特殊格.Add(新格)
        End If
    End Sub
    ''' <summary>
    ''' Sets 状态 to 删除画字.
    ''' </summary>
    Private Sub Show删除(ByVal x As Long)
        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            With 主参数.特殊格(序号)
                .状态 = 内容类型.删除画字
            End With

        Else
            Dim 新格 As New 特格 With {.编号 = x, .状态 = 内容类型.删除画字}

            主参数.特殊格.Add(新格)
        End If
    End Sub

    ''' <summary>
    ''' Drops the whole entry, not just its 状态, so every override for that code goes. This works the
    ''' same as Remove特殊格, but by index.
    ''' </summary>
    Private Sub 移除格状态(ByVal x As Long)

        Dim 序号 = 主参数.特殊格.FindIndex(Function(z) z.编号 = x)
        If 序号 >= 0 Then
            主参数.特殊格.RemoveAt(序号)
        End If

    End Sub
End Class
