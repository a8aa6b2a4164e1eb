' Stands in for the maker's FenmetraPanel 模板: the enums, cell and element records, fonts,
' folders and converters that the program and ZitieControl name.
Public Module 模板

    Public Enum 内容类型
        正常内容
        九宫格
        佛头
        删除画字
        单格
        圆圈
        字帖
        手写
        挖空版
        控笔
        描红
        擦除画
        文字
        无内容
        显星
        显编
        汉字
        空白
        笔画
        笔顺
        组字
        组框
        退格画字
        部首
    End Enum

    Public Enum 实心字样
        无
        九边界
        其他释义
        填空格
        大武
        实心
        描红格
        描黄格
        正体
        直接解析
        空心
        笔顺
        第二声调
        简体
        繁体
        至臻
        边左边界
        隐边界
        顶横线
    End Enum

    Public Enum 单元事件
        无
        九宫格
        佛头
        使用特格
        偏移
        其他
        其他释义
        删除特格
        单格
        圆圈
        填空刷子
        大写
        孔明
        字号
        字库
        字色
        小写
        底格
        底色
        控笔
        描红
        描红刷子
        描黄刷子
        散点
        散点色
        文字
        旋转
        更改总页码
        汉字
        清理
        直接解析
        空格
        空笔势
        笔势色
        笔画
        笔顺
        简体
        粗细
        组字
        组框
        编辑笔势
        缩放
        设置变更
        跳转页码
        边左边界
        边距
        退格擦除
        透明
        间距
    End Enum

    ''' <summary>无 is the default: no overlay.</summary>
    Public Enum 叠加形态
        无
        笔势
        组左边界
    End Enum

    Public Enum 锁定状态
        默认
        锁定
        解锁
    End Enum

    ''' <summary>无 is the default: a template open to everyone.</summary>
    Public Enum 模板权限
        无
        Vip特供
        品牌标志
        唯代理
        推广客户
    End Enum

    ''' <summary>自动 is the default: pages follow Snum (PageNumSub's Case Else).</summary>
    Public Enum 分页类型
        自动
        默认不分
        字号设定
    End Enum

    Public Enum 操作对象
        全局设置
    End Enum

    Public Enum 控件类型
        文本格 = 0
        模组 = 1
        图片 = 2
        文本 = 3
        图元 = 4
        矢画图 = 5
        笔顺格 = 6
        全局设置 = 7
    End Enum

    ''' <summary>The values follow the page counts in PageNumSub (Case 2, 4, 5).</summary>
    Public Enum 重复类型
        普通 = 0
        鉴赏 = 2
        空白 = 4
        带拼音 = 5
    End Enum

    Public Enum 流式排列
        横向
        纵向
    End Enum

    Public Enum 模块指令
        文字格
        文本
        图片
        矢量
        笔顺格
        矩形
        图形
        模块
    End Enum

    ''' <summary>笔画 is the stroke picker's own library; 部首 the radicals.</summary>
    Public Enum 文字库
        笔画
        部首
    End Enum

    Public Enum 软件版本
        基础版 = 0
        家庭版 = 1
        专业版 = 2
    End Enum

    ''' <summary>The property editors. Aliases carry the value of the editor they name. In 模板, so
    ''' that it is reachable as FenmetraPanel.属性类型 and, bare, wherever 模板 or FenmetraPanel is imported.</summary>
    Public Enum 属性类型
        配置文件 = 0
        全局属性 = 0
        全局设置 = 0
        文字格 = 1
        文本格属性 = 1
        模块 = 2
        模组属性 = 2
        模块属性 = 2
        文特格 = 3
        笔顺格 = 4
        笔顺格属性 = 4
        线框 = 5
        线框属性 = 5
        图形 = 6
        图元属性 = 6
        图片 = 7
        图片属性 = 7
        文字 = 8
        文字属性 = 8
        矢画图 = 9
        矢图属性 = 9
        隐藏 = 10
        未知 = 11
        组 = 12
        模组全局 = 13
    End Enum

    ''' <summary>A grid (底格) by name.</summary>
    Public Class DLineS
        Public Enum 类型
            直线
            叠加
        End Enum
        Public Property Name As String = "方格"
    End Class

    Public Class 笔划
        Public Property 落笔 As Double = 0
    End Class

    ''' <summary>The settings of one special cell, keyed by its 编号.</summary>
    Public Class 特格
        Public Property 编号 As Long
        Public Property 文字 As String = ""
        Public Property 状态 As 内容类型
        Public Property 字样 As 实心字样
        Public Property 事件 As 单元事件
        Public Property 叠加 As 叠加形态
        Public Property 锁定 As 锁定状态
        Public Property 控类 As DLineS.类型
        Public Property 格子 As String = ""
        Public Property 字体 As FontFamily
        Public Property 汉字库 As String = ""
        Public Property 字号 As Double
        Public Property 字色 As Brush
        Public Property 字透 As Double
        Public Property 笔划 As New 笔划
    End Class

    ''' <summary>One cell as drawn.</summary>
    Public Class 单元
        Public Property 编号 As Long
        Public Property 状态 As 内容类型
        Public Property 字样 As 实心字样
        Public Property 事件 As 单元事件
        Public Property 叠加 As 叠加形态
        Public Property 锁定 As 锁定状态
        Public Property 卡片 As CyvoTo.Card = New CyvoTo.HanYin
        Public Property 字体 As FontFamily = 字库.默认字体
        Public Property 字号 As Double = 50
        Public Property 字色 As Brush = CyvoTo.颜色.黑色笔刷
        Public Property 字透 As Double = 100
        Public Property 底格 As New DLineS
        Public Property 边框 As Thickness
        Public Property 笔划 As New 笔划
    End Class

    ''' <summary>What a dialog or editor hands back with a 单元事件.</summary>
    Public Class 事件内容
        Public Enum 类型
            文本格
            模块
            特格
        End Enum
        Public Property 编号 As Long
        Public Property 信息 As String = ""
    End Class

    ''' <summary>One element placed on the page: its 数据 is the element's JSON.</summary>
    Public Class 控件
        Public Property 编号 As Long
        Public Property 类型 As 控件类型
        Public Property 数据 As String = ""
        Public Property 序号 As Integer
        Public Property 总量 As Integer

        ''' <summary>Drops the cards' stroke orders and handwriting vectors from 数据, as the
        ''' program does for the page's own cards before saving.</summary>
        Public Sub 清理矢量()
            改行(Sub(r) r.清理矢量())
        End Sub

        ''' <summary>Applies 改 to the settings row that 数据 holds (a module's, a text or stroke
        ''' block's) and writes it back; False for other elements or unreadable data.</summary>
        Friend Function 改行(改 As Action(Of 行)) As Boolean
            Try
                Select Case 类型
                    Case 控件类型.模组
                        Dim m = JsonConvert.DeserializeObject(Of 模块)(数据)
                        改(m.参)
                        数据 = JsonConvert.SerializeObject(m)
                    Case 控件类型.文本格, 控件类型.笔顺格
                        Dim r = JsonConvert.DeserializeObject(Of 行)(数据)
                        改(r)
                        数据 = JsonConvert.SerializeObject(r)
                    Case Else
                        Return False
                End Select
                Return True
            Catch ex As Exception
                CyvoTo.Tlog.WriteLine(ex.ToString)
                Return False
            End Try
        End Function
    End Class

    Public Class 图元
        Public Enum 图元类型
            方
            线
        End Enum
        Public Property 编号 As Long
        Public Property 类型 As 图元类型
        Public Property 扩展 As New 页码扩展
    End Class

    ''' <summary>A stroke-order cell: a text cell row drawn stroke by stroke.</summary>
    Public Class 笔顺
        Inherits 行
    End Class

    Public Class 图片
        Public Property 编号 As Long
        Public Property 页码 As Integer = 1
        Public Property 组号 As Long
        Public Property 行号 As Long
        Public Property 图源 As String = ""
        Public Property 坐标 As Point
        Public Property 尺寸 As Size
        Public Property 区域 As Rect
        Public Property 背景 As Boolean
        Public Property 扩展 As New 页码扩展
    End Class

    Public Class 文本
        Public Property 编号 As Long
        Public Property 坐标 As Point
        Public Property 扩展 As New 页码扩展
    End Class

    Public Class 字库
        Public Shared ReadOnly Property 默认字体 As FontFamily = 字体库.楷体
    End Class

    Public Class 字体库
        Public Shared ReadOnly Property 楷体 As New FontFamily("楷体")
    End Class

    Public Class 地址库
        ''' <summary>Where sheets are saved, in lower case (the program compares lower-cased paths).</summary>
        Public Shared ReadOnly Property 保存字帖 As String = (AppDomain.CurrentDomain.BaseDirectory & "我的字帖\").ToLower
    End Class

    ''' <summary>The 字样 for a Page.Ziyang text: the menu names, or a 实心字样 name.</summary>
    Public Function 字样转换(名称 As String) As 实心字样
        Select Case 名称
            Case "实心字", "实体字" : Return 实心字样.实心
            Case "空心字" : Return 实心字样.空心
            Case "解析字" : Return 实心字样.直接解析
        End Select
        Dim r As 实心字样
        Return If([Enum].TryParse(名称, r), r, 实心字样.无)
    End Function

    ''' <summary>The font for a writing style (Page.Shuti).</summary>
    Public Function 名称转字体(名称 As String) As FontFamily
        Select Case 名称
            Case "行书", "行楷书" : Return New FontFamily("STXingkai")
            Case "隶书" : Return New FontFamily("LiSu")
            Case Else : Return 字体库.楷体
        End Select
    End Function

    ''' <summary>A cell carrying a special cell's settings; its grid is the 特格's 格子.</summary>
    Public Function 特格转单元(t As 特格) As 单元
        Dim d As New 单元 With {.编号 = t.编号, .状态 = t.状态, .字样 = t.字样, .事件 = t.事件, .叠加 = t.叠加,
            .锁定 = t.锁定, .字号 = t.字号, .字透 = t.字透, .笔划 = t.笔划}
        If t.字体 IsNot Nothing Then d.字体 = t.字体
        If t.字色 IsNot Nothing Then d.字色 = t.字色
        If t.格子 <> "" Then d.底格 = New DLineS With {.Name = t.格子}
        d.卡片.汉字 = t.文字
        Return d
    End Function

    ''' <summary>The next free 行 in group 组 on page 页: one past the highest 行 the library's
    ''' elements use there.</summary>
    Public Function 新行号(控件库 As List(Of 控件), 页 As Integer, ByRef 组 As Long) As Long
        Dim 最高 As Long = 0
        For Each c In 控件库
            Dim n As New CyvoTo.数据.编号
            n.分解(c.编号)
            If n.页 = 页 AndAlso n.组 = 组 Then 最高 = Math.Max(最高, n.行)
        Next
        Return 最高 + 1
    End Function
End Module
