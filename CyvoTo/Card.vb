''' <summary>
''' One character's card on a sheet.
''' </summary>
Public Class Card
    Public Property 汉字 As String = ""
End Class

''' <summary>
''' A character card with its pinyin, structure, stroke order and handwriting.
''' </summary>
Public Class HanYin
    Inherits Card
    Public Property 拼音 As String = ""
    Public Property 结构 As String = ""
    Public Property 笔顺 As New 笔顺库
    Public Property 手写 As New 手写体
End Class

''' <summary>
''' The stroke order of one character, a stroke a path.
''' </summary>
Public Class 笔顺库
    Public Property 笔画 As New List(Of String)
End Class

''' <summary>
''' A handwritten form of one character: its strokes as vector path data.
''' </summary>
Public Class 手写体
    Public Property 矢量 As String = ""
End Class

''' <summary>
''' The cards of one sheet.
''' </summary>
Public Class CardLI
    Public Property LI As New List(Of HanYin)
    ''' <summary>
    ''' False until the cards are loaded for the current text.
    ''' </summary>
    Public Property 加载 As Boolean = False
    Public Property Path As String = ""

    ''' <summary>
    ''' Drops the file path, so a saved sheet carries none of this machine's folders.
    ''' </summary>
    Public Sub ClearPath()
        Path = ""
    End Sub
End Class
