' Holds the settings of a page layout as auto-properties with defaults, so a new Page is usable
' without further setup: grid and cell sizes, text, font, background pictures and labels. 打印纸
' derives paper sizes from the default printer's ISO A4 size. A4 queries the print queue, A3 is
' built from A4, and B5 and K16 convert centimetres through Dpi, which itself calls A4. 纸张 pairs
' one size under 纵向 with the same size, width and height swapped, under 横向.
Imports System.Web.Script.Serialization
Imports System.Windows
Imports System.Windows.Media

Public Class OnePage
    Public Property Num As Integer = 1
    Public Property Li As New List(Of String)
    Public Property S As Integer = 0
    Public Property E As Integer = 0
End Class
Public Class Page
    Public Property ActiveKey As New List(Of String)
    Public Property [Type] As String = "Auto"
    Public Property Style As String = ""
    Public Property Paper As String = ""
    Public Property Ftyp As String = "baxing"
    Public Property Snum As Integer = 0
    Public Property Psize As Size = New Size(100, 100)
    Public Property Pfx As String = "纵向"  '纸张方向
    Public Property Tool As String = "硬笔"
    Public Property Shuti As String = "楷书"
    Public Property Dige As String = "回字格"
    Public Property Shuxie As String = "横向书写"
    Public Property XYN As Size = New Size(5, 6) '行列
    Public Property LTG As Size = New Size(0, 0)
    Public Property Eli As String = "" '单行行间
    Public Property Sli As String = ""  '段落间
    Public Property Csize As Size = New Size(60, 50) '单元格宽高
    Public Property Ziyang As String = "实体字" '实体字、空心字、半实体(最少笔画)
    Public Property Fsize As Double = 50   '字体大小
    Public Property Content As String = "锄禾日当午汗滴禾下土谁知盘中餐粒粒皆辛苦"
    Public Property Pic As New List(Of Bgpic)
    Public Property Tag As New List(Of Label)
    ''' <summary>
    ''' The font family is loaded from the Fonts folder under the application's base directory each
    ''' time a Page is created, and the first family in that file is used.
    ''' </summary>
    Public Property Font As FontFamily = Fonts.GetFontFamilies(AppDomain.CurrentDomain.BaseDirectory & "Fonts\硬楷.TTF")(0)
    Public Property Padding As Thickness

End Class


<Serializable>
Public Class Bgpic

    Public Property Name As String = ""
    Public Property Index As Integer
    Public Property Path As String
    ''' <summary>
    ''' _Size is public and Size only forwards to it, so both expose the same value.
    ''' </summary>
    Public Property _Size As Size
    Public Property Size As Size
        Get
            Return _Size
        End Get
        Set(value As Size)
            _Size = value
        End Set
    End Property
    Public Property XY As Point '左上坐标
    Public Property Ran As Integer
    Public Property Opc As Double

End Class


Public Class Label
    Public Property Content As String
    Public Property FontSize As Integer = 24
    Public Property Shuxie As Integer = 0

    Public Property Ran As Integer

End Class
Public Class Spage
    Public Property Pid As String
    Public Property Otime As Long
    Public Property Page As New Page

End Class

Public Class PageNum

    Public Property ID As Integer
    Public Property Info As String

End Class
Public Class ComboLi

    Public Property Id As Integer = 72
    Public Property Val As String = "低"

End Class

Public Class 打印纸
    Public Property Name As Integer = 11
    Public Property Direc As Integer = 1

    Public Shared Function A3() As 纸张
        Dim Re = New 纸张
        Dim Pm = A4.横向
        ' A4.横向 has the A4 height as its width. So the 纵向 A3 size is the A4 height by twice the A4
        ' width, and the 横向 size swaps those two.
        Re.横向 = New System.Printing.PageMediaSize(Pm.Height * 2, Pm.Width)
        Re.纵向 = New System.Printing.PageMediaSize(Pm.Width, Pm.Height * 2)
        Return Re
    End Function

    Public Shared Function A4() As 纸张
        Dim R As New 纸张
        Dim Pm As New System.Printing.PageMediaSize(0, 0)
        Try
            ' If the queue lists no ISO A4 size, FirstOrDefault returns Nothing and reading its
            ' Width throws. That lands in the same fallback as a failing print server.
            Pm = System.Printing.LocalPrintServer.GetDefaultPrintQueue.GetPrintCapabilities.PageMediaSizeCapability.FirstOrDefault(Function(x) x.PageMediaSizeName = System.Printing.PageMediaSizeName.ISOA4)
            Tlog.WriteLine("正常纸张尺寸：" & Pm.Width & "," & Pm.Height)
        Catch ex As Exception
            Tlog.WriteLine(ex.ToString)
            Pm = New System.Printing.PageMediaSize(793.700787401575, 1122.51968503937)
            Tlog.WriteLine("加载纸张尺寸：" & Pm.Width & "," & Pm.Height)
        End Try

        R.纵向 = Pm
        R.横向 = New System.Printing.PageMediaSize(Pm.Height, Pm.Width)
        Return R
    End Function
    Public Shared Function B5() As 纸张
        Dim R = New 纸张
        ' Centimetres become device units through Dpi / 2.54. Each Dpi call repeats the A4 lookup,
        ' so building B5 queries the print queue four times.
        R.纵向 = New System.Printing.PageMediaSize(17.6 * Dpi / 2.54, 25 * Dpi / 2.54)
        R.横向 = New System.Printing.PageMediaSize(25 * Dpi / 2.54, 17.6 * Dpi / 2.54)
        Return R
    End Function
    Public Shared Function K16() As 纸张
        Dim R = New 纸张
        R.纵向 = New System.Printing.PageMediaSize(19.5 * Dpi / 2.54, 27.1 * Dpi / 2.54)
        R.横向 = New System.Printing.PageMediaSize(27.1 * Dpi / 2.54, 19.5 * Dpi / 2.54)
        Return R
    End Function
    Public Shared Function Dpi() As Integer
        ' Dots per inch come from the A4 portrait width spread over 21 cm. With the fallback width
        ' this gives 793.70 / 21 * 2.54 ≈ 96.
        Dim A = A4.纵向.Width / 21 * 2.54
        Return CInt(A)
    End Function

End Class
Public Class 纸张
    Public Property 纵向 As New System.Printing.PageMediaSize(1, 1)
    Public Property 横向 As New System.Printing.PageMediaSize(1, 1)
End Class
