Imports System.Windows.Media

''' <summary>
''' Named colours and the shared brushes the sheets draw with.
''' </summary>
Public Class 颜色
    ''' <summary>
    ''' Traditional Chinese colours; each value is the colour as ARGB.
    ''' </summary>
    Public Enum 中国 As UInteger
        灰色 = &HFF808080UI
        橙黄 = &HFFFFA400UI
    End Enum

    ''' <summary>
    ''' One colour, as a colour picker hands it on.
    ''' </summary>
    Public Class 色彩
        Public Property 色彩 As Color = Colors.Black
    End Class

    Public Shared ReadOnly 黑色笔刷 As Brush = 冻结(Brushes.Black.Color)
    Public Shared ReadOnly 描红笔刷 As Brush = 冻结(Color.FromRgb(&HFF, &H66, &H66))
    Public Shared ReadOnly 可调笔刷 As Brush = 冻结(Color.FromRgb(&H99, &H99, &H99))
    Public Shared ReadOnly 微透笔刷 As Brush = 冻结(Color.FromArgb(&H1A, &HFF, &HFF, &HFF))

    ''' <summary>
    ''' A frozen brush of the named colour, so any thread may use it.
    ''' </summary>
    Public Shared Function 笔刷(c As 中国) As Brush
        Dim v As UInteger = c
        Return 冻结(Color.FromArgb(v >> 24, (v >> 16) And &HFF, (v >> 8) And &HFF, v And &HFF))
    End Function

    Private Shared Function 冻结(c As Color) As Brush
        Dim b As New SolidColorBrush(c)
        b.Freeze()
        Return b
    End Function
End Class
