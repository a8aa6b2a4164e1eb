Namespace 数据
    ''' <summary>
    ''' The number of a cell or a sheet element: its page, group, row and column in one Long,
    ''' 页 × 10^12 + 组 × 10^8 + 行 × 10^4 + 列, so 组, 行 and 列 each stay below 10000.
    ''' </summary>
    Public Class 编号
        Private Const 位 As Long = 10000
        Public Property 页 As Integer
        Public Property 组 As Integer
        Public Property 行 As Integer
        Public Property 列 As Integer

        Public Sub New()
        End Sub

        Public Sub New(页 As Integer, 组 As Integer, 行 As Integer, 列 As Integer)
            Me.页 = 页 : Me.组 = 组 : Me.行 = 行 : Me.列 = 列
        End Sub

        ''' <summary>
        ''' Takes the parts out of the number.
        ''' </summary>
        Public Sub 分解(n As Long)
            列 = n Mod 位
            行 = (n \ 位) Mod 位
            组 = (n \ 位 \ 位) Mod 位
            页 = n \ 位 \ 位 \ 位
        End Sub

        Public Function 合成() As Long
            Return ((CLng(页) * 位 + 组) * 位 + 行) * 位 + 列
        End Function

        ''' <summary>
        ''' The same cell on page 页.
        ''' </summary>
        Public Function 新码(n As Long, 页 As Integer) As Long
            分解(n)
            Me.页 = 页
            Return 合成()
        End Function

        ''' <summary>
        ''' The number of the group the cell is in (row and column 0).
        ''' </summary>
        Public Function 分组(n As Long) As Long
            分解(n)
            行 = 0 : 列 = 0
            Return 合成()
        End Function

        ''' <summary>
        ''' The number of the row the cell is in (column 0).
        ''' </summary>
        Public Function 分列(n As Long) As Long
            分解(n)
            列 = 0
            Return 合成()
        End Function
    End Class
End Namespace
