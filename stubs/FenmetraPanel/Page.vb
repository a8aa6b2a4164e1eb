' Stands in for the maker's FenmetraPanel Page: the settings of one practice sheet, saved and
' opened as JSON, with its special cells, its modules (模组) and its cards (Cli).

Public Class Page
    ''' <summary>新建 is the default: a fresh template; Load marks a sheet opened from a file.</summary>
    Public Enum 操作类型
        新建
        Load
        模块移动
        模块删除
        控件角度
        内容
        属性
    End Enum

    ''' <summary>Hands a module or text block back to its property editor.</summary>
    Public Event 返回控件(控件 As 属性类型, 序号 As Integer, 数据 As String)

    Public Property 名称 As String = ""
    Public Property 操作 As 操作类型
    Public Property 权限 As 模板权限
    Public Property 有效期 As Long
    Public Property UserId As String = ""
    Public Property Support As String = ""
    Public Property 总页 As Integer = 1
    Public Property [Type] As String = "Auto"
    Public Property Style As String = ""
    Public Property Ftyp As String = ""
    Public Property Paper As String = "A4"
    Public Property Pfx As String = "纵向"
    Public Property Tool As String = "硬笔"
    Public Property Shuti As String = "楷书"
    Public Property Shuxie As String = "横向书写"
    Public Property Dige As String = "田字格"
    Public Property Ziyang As String = "实心字"
    Public Property Font As FontFamily = 字库.默认字体
    Public Property Fsize As Double = 50
    Public Property Content As String = ""
    Public Property Title As New List(Of String)
    Public Property Snum As Integer
    Public Property Psize As Size
    Public Property XYN As New Size(5, 6)
    Public Property ARC As New 行列
    Public Property Csize As New Size(60, 60)
    Public Property LTG As Point
    Public Property Padding As Thickness
    Public Property Eli As String = ""
    Public Property Sli As String = ""
    Public Property 元素 As 内容类型 = 内容类型.字帖
    Public Property 重复 As 重复类型
    Public Property 事件 As 单元事件
    Public Property Fenye As 分页类型
    Public Property 叠加 As 叠加形态
    Public Property Wop As Double = 100
    Public Property Dop As Double = 100
    Public Property Gop As Double = 100
    Public Property Bop As Double = 100
    Public Property 外框透明度 As Double = 100
    Public Property Tcolor As Brush = CyvoTo.颜色.黑色笔刷
    Public Property Lcolor As Brush = CyvoTo.颜色.黑色笔刷
    Public Property Dcolor As Brush = CyvoTo.颜色.描红笔刷
    Public Property Gcolor As Brush = CyvoTo.颜色.描红笔刷
    Public Property Bcolor As Brush = CyvoTo.颜色.描红笔刷
    Public Property 整体背景 As Brush = CyvoTo.颜色.微透笔刷
    Public Property BeiSe As Brush = CyvoTo.颜色.微透笔刷
    Public Property 背色形式 As Integer
    Public Property 外框 As Thickness
    Public Property 内框 As Thickness
    Public Property KuangJu As Double
    Public Property 行距 As Double
    Public Property JianJu As Double
    Public Property Zuju As Double
    Public Property 跨行 As Integer
    Public Property 内行 As Integer = 1
    Public Property 内列 As Integer = 1
    Public Property 外行 As Integer = 1
    Public Property 外列 As Integer = 1
    Public Property 长度 As Integer = 1
    Public Property 补位 As Integer
    Public Property 基组 As Integer
    Public Property 矢量区 As String = ""
    Public Property Bihua As String = ""
    Public Property Zuhe As String = ""
    Public Property 菜单 As String = ""
    Public Property 部首 As String = ""
    Public Property 生字条 As String = ""
    Public Property TeShuGe As Boolean
    Public Property ChuanTou As Boolean
    Public Property 特殊格 As New List(Of 特格)
    Public Property 模组 As New 模组
    Public Property Cli As New CyvoTo.CardLI

    ''' <summary>Annotates the modules' text with the sheet's cards (pinyin, structure ...): each
    ''' character of a text block or module that has no card of its own gets the sheet's card
    ''' for that character.</summary>
    Public Sub 标注入模组()
        For Each c In 模组.控件库
            c.改行(Sub(r)
                      Dim t = If(r.内容, "")
                      For i = 0 To t.Length - 1
                          Dim z = t(i).ToString
                          If i < r.卡片.Count AndAlso r.卡片(i).汉字 = z Then Continue For
                          Dim k = Cli.LI.Find(Function(x) x.汉字 = z)
                          If k IsNot Nothing Then r.置卡片(i, k)
                      Next
                  End Sub)
        Next
    End Sub

    ''' <summary>Puts card C at 序号 of the module or text block I, and hands that element back
    ''' to its editor.</summary>
    Public Sub 卡片入模组(I As Long, C As CyvoTo.Card, 序号 As Integer)
        Dim k = 模组.控件库.Find(Function(x) x.编号 = I)
        If k Is Nothing OrElse Not k.改行(Sub(r) r.置卡片(序号, C)) Then Return
        RaiseEvent 返回控件(If(k.类型 = 控件类型.模组, 属性类型.模块属性, 属性类型.文本格属性), k.序号, k.数据)
    End Sub
End Class
