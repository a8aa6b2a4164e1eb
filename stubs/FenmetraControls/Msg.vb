' Stand-in for FenmetraControls' message dialogs (Msg, MessageBoxY) and its log (日志): the
' prompts are WPF message boxes, the log is CyvoTo.Tlog.
Imports CyvoTo

Public Class Msg
    Public Shared Sub Warning(m As String, Optional 宽 As Double = 200, Optional 主窗 As Window = Nothing, Optional 字号 As Double = 14)
        MessageBox.Show(m, "易字帖", MessageBoxButton.OK, MessageBoxImage.Warning)
    End Sub

    ''' <summary>
    ''' True where the answer is Yes.
    ''' </summary>
    Public Shared Function 询问(m As String, Optional 宽 As Double = 200, Optional 主窗 As Window = Nothing, Optional 字号 As Double = 14) As Boolean
        Return MessageBox.Show(m, "易字帖", MessageBoxButton.YesNo, MessageBoxImage.Question) = MessageBoxResult.Yes
    End Function

    ''' <summary>
    ''' Yes saves, No discards, Cancel leaves things as they are.
    ''' </summary>
    Public Shared Function 保存(m As String, Optional 宽 As Double = 200, Optional 主窗 As Window = Nothing, Optional 字号 As Double = 14) As 指令集
        Select Case MessageBox.Show(m, "易字帖", MessageBoxButton.YesNoCancel, MessageBoxImage.Question)
            Case MessageBoxResult.Yes
                Return 指令集.保存
            Case MessageBoxResult.No
                Return 指令集.放弃
            Case Else
                Return 指令集.取消
        End Select
    End Function

    ''' <summary>
    ''' Shows a notice; True where the reader accepts it.
    ''' </summary>
    Public Shared Function 公告(m As String, Optional 宽 As Double = 200, Optional 主窗 As Window = Nothing, Optional 字号 As Double = 14) As Boolean
        Return MessageBox.Show(m, "公告", MessageBoxButton.OKCancel, MessageBoxImage.Information) = MessageBoxResult.OK
    End Function
End Class

Public Class MessageBoxY
    Public Shared Sub Warning(m As String, Optional 宽 As Double = 200, Optional 主窗 As Window = Nothing, Optional 字号 As Double = 14, Optional 字色 As String = "FFFFFF", Optional 底色 As String = "7F000000")
        Msg.Warning(m, 宽, 主窗, 字号)
    End Sub
End Class

Public Class 日志
    Public Shared Sub WriteLine(s As String)
        Tlog.WriteLine(s)
    End Sub

    ''' <summary>
    ''' Notes in the log that a routine no longer in use was called.
    ''' </summary>
    Public Shared Sub 作废(名称 As String)
        Tlog.WriteLine("作废: " & 名称)
    End Sub
End Class
