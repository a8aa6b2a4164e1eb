' Declares delegate signatures nested in the MainWindow partial class, grouped by region for
' wrapped asynchronous calls and login events; it holds no state or logic of its own.
Imports System.Security.Cryptography
Imports CyvoTo
Imports Fenmetra.Utility
Imports FenmetraControls
Imports FenmetraPanel
Imports Newtonsoft.Json
Imports ZitieControl
Partial Public Class MainWindow
    Inherits WindowBase

#Region "封装异步函数"
    Public Delegate Sub RunHandler(T As String)
    ''' <summary>
    ''' Same single-string signature as RunHandler, yet a distinct delegate type, so an instance of
    ''' one is not directly assignable to the other.
    ''' </summary>
    Public Delegate Sub ProHandler(s As String)
    Public Delegate Sub WaitHandler(s As Boolean, m As String)
    Public Delegate Sub SXHandler(I As Integer)
#End Region
#Region "事件 登录"
    Public Delegate Sub CloseFromEventHandler(c As Boolean)
    Public Delegate Sub StrHandler(s As User)
    ''' <summary>
    ''' The qualified name pins this to FenmetraPanel.Page whatever other imports declare.
    ''' </summary>
    Public Delegate Sub PageHandler(P As FenmetraPanel.Page)
    Public Delegate Sub ObjHandler(o As Object, v As String)
#End Region

End Class
