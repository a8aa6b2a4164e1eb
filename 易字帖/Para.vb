Imports CyvoTo

''' <summary>
''' The program's start parameters, its version and its fixed settings.
''' </summary>
Module Para
    ''' <summary>
    ''' The sheet the program was started with (opened from a file), or "".
    ''' </summary>
    Public ReadOnly StartPath As String = If(Environment.GetCommandLineArgs().Length > 1, Environment.GetCommandLineArgs()(1), "")
    ''' <summary>
    ''' The build number the server's version is compared with, and the version shown.
    ''' </summary>
    Public Const MyVer As Integer = 1
    Public Const PubVer As String = "1.0"
    ''' <summary>
    ''' The account's letter in the shown version: B basic, F family, V professional, S trial, T beta.
    ''' </summary>
    Public VerStr As String = "B"
    Public Shiyong As Boolean = False
    Public Shi As String = ""
    Public userID As String = ""
    ''' <summary>
    ''' Milliseconds a delayed request waits for a newer one before it runs.
    ''' </summary>
    Public Const 延时 As Integer = 300

    ''' <summary>
    ''' The tutorial page, from the setting Base/Course.
    ''' </summary>
    Public ReadOnly Property 教程网址 As String
        Get
            Return Setting.Read("Base", "Course", "")
        End Get
    End Property
End Module
