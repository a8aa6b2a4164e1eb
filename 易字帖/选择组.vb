Imports System.Windows.Media
Public Class 选择组
    Property 编号 As New List(Of Long)
    Property 文字 As New List(Of String) From {" "}
    Property 字体 As System.Windows.Media.FontFamily = FenmetraPanel.模板.字体库.楷体
    ''' <summary>
    ''' Resets both lists; 文字 returns to a single space entry, matching its initial value.
    ''' </summary>
    Public Sub 清理()
        编号.Clear()
        文字.Clear()
        文字.Add(" ")
    End Sub
End Class
