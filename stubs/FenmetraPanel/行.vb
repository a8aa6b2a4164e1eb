' Stands in for the maker's FenmetraPanel rows and modules: 行 (the settings of a text cell
' block or of the whole page), its 页码扩展, the module records 模块/模组, and 页/页码, which
' keep the highest page the modules in use reach.

''' <summary>The rows and columns of a text cell block.</summary>
Public Class 行列
    Public Property 行数 As Integer = 1
    Public Property 列数 As Integer = 1
    Public ReadOnly Property 总数 As Integer
        Get
            Return 行数 * 列数
        End Get
    End Property
End Class

''' <summary>Which pages an element shows on and how its content runs over pages.</summary>
Public Class 页码扩展
    ''' <summary>全部: on every page; 页: pinned to 该页.</summary>
    Public Enum 扩展类型
        全部
        页
    End Enum
    ''' <summary>常规: one page; 最多: as many pages as its content fills; 循环: content over whole blocks.</summary>
    Public Enum 内容模式
        常规
        最多
        循环
    End Enum
    Public Class 页数
        Public Property 总页 As Integer = 1
        Public Property 当前 As Integer = 1
    End Class
    Public Property 总页 As New 页数
    Public Property 类型 As 扩展类型
    Public Property 该页 As Integer = 1
    Public Property 模式 As 内容模式
End Class

''' <summary>The settings of a text cell block (or, from the global editor, of the whole page).</summary>
Public Class 行
    Public Property 编号 As Long
    Public Property 内容 As String = ""
    ''' <summary>The cards for 内容, one per character.</summary>
    Public Property 卡片 As New List(Of CyvoTo.HanYin)
    Public Property 字体 As FontFamily = 字库.默认字体
    Public Property 字号 As Double = 50
    Public Property 字样 As 实心字样 = 实心字样.实心
    Public Property 元素 As 内容类型 = 内容类型.字帖
    Public Property 重复 As 重复类型
    Public Property 排列 As 流式排列
    Public Property 文字透明度 As Double = 100
    Public Property 文字颜色 As Brush = CyvoTo.颜色.黑色笔刷
    Public Property 默认字色 As Brush = CyvoTo.颜色.黑色笔刷
    Public Property 底格 As New DLineS
    Public Property 底格透明度 As Double = 100
    Public Property 线框透明度 As Double = 100
    Public Property 外框透明度 As Double = 100
    Public Property 底格颜色 As Brush = CyvoTo.颜色.描红笔刷
    Public Property 线框颜色 As Brush = CyvoTo.颜色.描红笔刷
    Public Property 外框颜色 As Brush = CyvoTo.颜色.描红笔刷
    Public Property 整体背色 As Brush = CyvoTo.颜色.微透笔刷
    Public Property 背景颜色 As Brush = CyvoTo.颜色.微透笔刷
    Public Property 使用背景 As Integer
    Public Property 尺寸 As New Size(60, 60)
    Public Property 行数 As Integer = 6
    Public Property 列数 As Integer = 5
    Public Property 行列 As New 行列
    Public Property 长度 As Integer = 1
    Public Property 跨行 As Integer
    Public Property 坐标 As Point
    Public Property 位移 As Thickness
    Public Property 边框 As Thickness
    Public Property 内框 As Thickness
    Public Property 框距 As Double
    Public Property 行距 As Double
    Public Property 间距 As Double
    Public Property 角度 As Double
    Public Property 扩展 As New 页码扩展

    ''' <summary>The pages 内容 runs over under 扩展.模式 (as the window's 模块更新 counts them).</summary>
    Public Function 页数() As Integer
        Dim n = If(内容, "").Length, 块 = Math.Max(1, 长度)
        Select Case 扩展.模式
            Case 页码扩展.内容模式.最多 : 页数 = CInt(Math.Ceiling(n / 块))
            Case 页码扩展.内容模式.循环 : 页数 = CInt(Math.Ceiling(n / (块 * Math.Max(1, 行列.总数))))
            Case Else : 页数 = 1
        End Select
        Return Math.Max(1, 页数)
    End Function

    Friend Sub 清理矢量()
        卡片.ForEach(Sub(c)
                       c.笔顺 = New CyvoTo.笔顺库
                       c.手写.矢量 = ""
                   End Sub)
    End Sub

    ''' <summary>Sets the card at 序号, padding the list with empty cards up to it.</summary>
    Friend Sub 置卡片(序号 As Integer, c As CyvoTo.Card)
        Dim h = TryCast(c, CyvoTo.HanYin)
        If h Is Nothing Then h = New CyvoTo.HanYin With {.汉字 = c.汉字}
        Do While 卡片.Count <= 序号
            卡片.Add(New CyvoTo.HanYin)
        Loop
        卡片(序号) = h
    End Sub
End Class

''' <summary>A module (a block with its own settings row).</summary>
Public Class 模块
    Public Property 编号 As Long
    Public Property 参 As New 行
End Class

''' <summary>The elements of a sheet: text blocks, modules, pictures, texts, shapes.</summary>
Public Class 模组
    Public Property 控件库 As New List(Of 控件)
    ''' <summary>The page shown.</summary>
    Public Property 页码 As Integer = 1

    ''' <summary>The highest page that the elements reach: an element's page (from its 编号)
    ''' plus the pages its content runs over, less one. 0 when the library is empty.</summary>
    Public Function 最大页() As Integer
        Dim 最高 = 0
        For Each c In 控件库
            Dim n As New CyvoTo.数据.编号
            n.分解(c.编号)
            最高 = Math.Max(最高, n.页 + If(c.数据 = "", 1, 页数(c)) - 1)
        Next
        Return 最高
    End Function

    Private Shared Function 页数(c As 控件) As Integer
        Try
            Select Case c.类型
                Case 控件类型.模组 : Return JsonConvert.DeserializeObject(Of 模块)(c.数据).参.页数()
                Case 控件类型.文本格, 控件类型.笔顺格 : Return JsonConvert.DeserializeObject(Of 行)(c.数据).页数()
            End Select
        Catch ex As Exception
        End Try
        Return 1
    End Function
End Class

''' <summary>The page span of one module: 页数 pages from its own page (its 编号) plus 起始.</summary>
Public Class 页
    Public Property 编号 As Long
    Public Property 起始 As Integer
    Public Property 页数 As Integer = 1
End Class

''' <summary>Keeps each module's page span (by 编号) and gives the highest page reached.</summary>
Public Class 页码
    Private ReadOnly 跨度 As New Dictionary(Of Long, Integer)

    ''' <summary>Records P's span (replacing that module's earlier one) and returns the highest page.</summary>
    Public Function 最大页(P As 页) As Integer
        Dim n As New CyvoTo.数据.编号
        n.分解(P.编号)
        SyncLock 跨度
            跨度(P.编号) = n.页 + P.起始 + P.页数 - 1
        End SyncLock
        Return 最大页()
    End Function

    ''' <summary>The highest page recorded so far; 0 when none.</summary>
    Public Function 最大页() As Integer
        SyncLock 跨度
            Return If(跨度.Count = 0, 0, 跨度.Values.Max)
        End SyncLock
    End Function
End Class
