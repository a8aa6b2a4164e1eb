Imports System.IO

''' <summary>
''' The program's log: one file a day under Log\ beside the program, a line per entry.
''' </summary>
Public Class Tlog
    Private Shared ReadOnly Locker As New Object

    Public Shared ReadOnly Property LogFile As String
        Get
            Return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Log", Now.ToString("yyyyMMdd") & ".log")
        End Get
    End Property

    ''' <summary>
    ''' Appends one line, with the time in front, to today's log file.
    ''' </summary>
    Public Shared Sub WriteLine(s As String)
        SyncLock Locker
            Dim t As New Text(LogFile)
            t.CreatFile()
            File.AppendAllText(LogFile, Now.ToString("HH:mm:ss") & vbTab & s & vbCrLf)
        End SyncLock
    End Sub

    Public Shared Sub WriteEX(ex As Exception)
        WriteLine(ex.ToString)
    End Sub

    Public Shared Sub 输出(ex As Exception)
        Trace.WriteLine(ex.ToString)
        WriteEX(ex)
    End Sub

    Public Shared Sub 写日志(ex As Exception)
        WriteEX(ex)
    End Sub

    ''' <summary>
    ''' Logs the error and shows its message under the given title.
    ''' </summary>
    Public Shared Sub Msg(ex As Exception, title As String)
        WriteEX(ex)
        MsgBox(ex.Message, MsgBoxStyle.Exclamation, title)
    End Sub

    ''' <summary>
    ''' The class and method that call 类名, as "Class.Method".
    ''' </summary>
    Public Shared Function 类名() As String
        Dim m = New StackFrame(1).GetMethod
        Return m.DeclaringType.Name & "." & m.Name
    End Function

    Public Shared Function 时间类名() As String
        Dim m = New StackFrame(1).GetMethod
        Return Now.ToString("HH:mm:ss.fff") & " " & m.DeclaringType.Name & "." & m.Name
    End Function
End Class
