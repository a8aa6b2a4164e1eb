''' <summary>
''' The text work the program does on a sheet's content, titles and lists.
''' </summary>
Public Class 替换
    ''' <summary>
    ''' Sets item 序号 of the list to s, adding empty items up to it where the list is shorter.
    ''' Returns the same list.
    ''' </summary>
    Public Shared Function 追加(列表 As List(Of String), 序号 As Integer, s As String) As List(Of String)
        Do While 列表.Count <= 序号
            列表.Add("")
        Loop
        列表(序号) = s
        Return 列表
    End Function

    ''' <summary>
    ''' s 次数 times over when 重复, else s once: 追加(3, " ", True) gives three blank cells.
    ''' </summary>
    Public Shared Function 追加(次数 As Integer, s As String, 重复 As Boolean) As String
        If Not 重复 Then Return s
        Return String.Concat(Enumerable.Repeat(s, Math.Max(次数, 0)))
    End Function

    ''' <summary>
    ''' Puts s into the text at 位置 (1 for the first character). 模式 3 writes s over as many
    ''' characters as it has; any other 模式 inserts it. A text shorter than 位置 is first filled
    ''' with blank cells (spaces).
    ''' </summary>
    Public Shared Function 文本更新(内容 As String, s As String, 位置 As Integer, 模式 As Integer) As String
        Dim i As Integer = 位置 - 1
        Dim t As String = 内容.PadRight(i)
        If 模式 <> 3 Then Return t.Insert(i, s)
        Return t.Substring(0, i) & s & If(t.Length > i + s.Length, t.Substring(i + s.Length), "")
    End Function

    ''' <summary>
    ''' How many times 字 stands in s, counted without overlap.
    ''' </summary>
    Public Shared Function 字出现次数(s As String, 字 As String) As Integer
        Return (s.Length - s.Replace(字, "").Length) \ 字.Length
    End Function

    ''' <summary>
    ''' True where s is one of the items of the comma-separated 序列.
    ''' </summary>
    Public Shared Function 字串在序列(s As String, 序列 As String) As Boolean
        Return 序列.Split(","c).Any(Function(x) x.Trim = s)
    End Function

    Public Shared Function 删除回车(s As String) As String
        Return s.Replace(vbCr, "").Replace(vbLf, "")
    End Function

    ''' <summary>
    ''' The number the text starts with; 0 where it starts with none, as for "".
    ''' </summary>
    Public Shared Function 转数字(s As String) As Double
        Return Val(s)
    End Function
End Class
