' Stands in for the maker's FenmetraPanel helpers and its grid test pieces: DoEvents, the grid
' paths (PathDige, XArr), the grid box Pbox, GridToBmp, the pinyin lookup HanziPinyin, and
' FenmetraPick's font record.
Imports System.IO
Imports System.Windows.Media.Imaging
Imports System.Windows.Threading

''' <summary>Lets the window's dispatcher run what is queued.</summary>
Public Class DoEvents
    ''' <summary>全部: also the background work (layout, render, input), else down to render only.</summary>
    Public Sub DoEvents(Optional 全部 As Boolean = True)
        Dim f As New DispatcherFrame
        Dispatcher.CurrentDispatcher.BeginInvoke(If(全部, DispatcherPriority.Background, DispatcherPriority.Render),
            New DispatcherOperationCallback(Function(o)
                                                 f.Continue = False
                                                 Return Nothing
                                             End Function), Nothing)
        Dispatcher.PushFrame(f)
    End Sub
End Class

''' <summary>A grid's lines as path data: Shi the solid ones, Xu the dashed ones.</summary>
Public Class XArr
    Public Property Shi As String = ""
    Public Property Xu As String = ""
End Class

''' <summary>The lines of a named grid for a cell of the given size.</summary>
Public Class PathDige
    Private ReadOnly S As Size
    Private _Name As String = ""
    Public Property Li As New XArr

    Public Sub New(S As Size)
        Me.S = S
    End Sub

    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            _Name = value
            Dim w = S.Width, h = S.Height
            Dim 十 = $"M{w / 2},0 V{h} M0,{h / 2} H{w}", 叉 = $"M0,0 L{w},{h} M{w},0 L0,{h}"
            Dim 井 = $"M{w / 3},0 V{h} M{w * 2 / 3},0 V{h} M0,{h / 3} H{w} M0,{h * 2 / 3} H{w}"
            Select Case value
                Case "田字格", "田格2" : Li = New XArr With {.Xu = 十}
                Case "米字格", "米格1", "米格2", "米格3", "小米格" : Li = New XArr With {.Xu = 十 & " " & 叉}
                Case "九宫格", "虚宫格" : Li = New XArr With {.Xu = 井}
                Case "井字格" : Li = New XArr With {.Shi = 井}
                Case "回字格" : Li = New XArr With {.Shi = $"M{w / 4},{h / 4} H{w * 3 / 4} V{h * 3 / 4} H{w / 4} Z"}
                Case "四线三格" : Li = New XArr With {.Shi = $"M0,0 H{w} M0,{h} H{w}", .Xu = $"M0,{h / 3} H{w} M0,{h * 2 / 3} H{w}"}
                Case Else : Li = New XArr
            End Select
        End Set
    End Property
End Class

''' <summary>A cell box that draws a grid: Dige its solid lines, Xuge its dashed ones (path data).</summary>
Public Class Pbox
    Inherits Border
    Private ReadOnly 实 As New Shapes.Path With {.Stroke = Brushes.Black, .StrokeThickness = 1}
    Private ReadOnly 虚 As New Shapes.Path With {.Stroke = Brushes.Black, .StrokeThickness = 1, .StrokeDashArray = New DoubleCollection({4, 2})}

    Public Sub New()
        Dim g As New Grid
        g.Children.Add(实)
        g.Children.Add(虚)
        Child = g
    End Sub

    Public Property Dige As String
        Get
            Return If(实.Data?.ToString, "")
        End Get
        Set(value As String)
            实.Data = If(String.IsNullOrEmpty(value), Nothing, Geometry.Parse(value))
        End Set
    End Property

    Public Property Xuge As String
        Get
            Return If(虚.Data?.ToString, "")
        End Get
        Set(value As String)
            虚.Data = If(String.IsNullOrEmpty(value), Nothing, Geometry.Parse(value))
        End Set
    End Property
End Class

''' <summary>Saves a visual as a PNG.</summary>
Public Class GridToBmp
    Public Sub RenderVisaulToBitmap(路径 As String, 元素 As FrameworkElement, dpi As Integer)
        路径 = 路径.Trim
        Dim b As New RenderTargetBitmap(Math.Max(1, CInt(元素.ActualWidth * dpi / 96)), Math.Max(1, CInt(元素.ActualHeight * dpi / 96)), dpi, dpi, PixelFormats.Pbgra32)
        b.Render(元素)
        Dim e As New PngBitmapEncoder
        e.Frames.Add(BitmapFrame.Create(b))
        Directory.CreateDirectory(System.IO.Path.GetDirectoryName(路径))
        Using f = File.Create(路径)
            e.Save(f)
        End Using
    End Sub
End Class

''' <summary>Looks up the readings of one character in py.csv (lines "汉:hàn,…") beside the program.</summary>
Public Class HanziPinyin
    Public Event ReHP(hp As CyvoTo.HanYinEntry)
    Public Property Schar As String = ""

    Public Sub Search()
        Dim hp As New CyvoTo.HanYinEntry With {.Hz = Schar}
        Dim f = AppDomain.CurrentDomain.BaseDirectory & "py.csv"
        If File.Exists(f) Then
            Dim l = File.ReadLines(f).FirstOrDefault(Function(x) x.StartsWith(Schar & ":"))
            If l IsNot Nothing Then hp.Py.AddRange(l.Substring(Schar.Length + 1).Split({","c}, StringSplitOptions.RemoveEmptyEntries))
        End If
        RaiseEvent ReHP(hp)
    End Sub
End Class

Namespace Global.FenmetraPick
    Public Class 系统字体
        ''' <summary>A font the font picker hands on, by name.</summary>
        Public Class 字库
            Public Property 名称 As String = ""
        End Class
    End Class
End Namespace
