Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Collections
Imports System.Diagnostics
Imports System.Windows


Namespace My
    ''' <summary>
    ''' Module used to define the properties that are available in the My Namespace for WPF projects.
    ''' </summary>
    ''' <remarks></remarks>
    <Global.Microsoft.VisualBasic.HideModuleName()> _
    Module MyWpfExtension

        ''' <summary>
        ''' Each provider creates its object on the first GetInstance call and returns it
        ''' afterwards.
        ''' </summary>
        Private s_Computer As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Devices.Computer)
        Private s_User As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.ApplicationServices.User)
        Private s_Windows As New ThreadSafeObjectProvider(Of MyWindows)
        Private s_Log As New ThreadSafeObjectProvider(Of Global.Microsoft.VisualBasic.Logging.Log)

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Application() As 易字帖.Application
            Get
                ' Casts the running WPF application to the project's Application class; this
                ' throws if the current application is of another type.
                Return CType(Global.System.Windows.Application.Current, 易字帖.Application)
            End Get
        End Property

        ''' <summary>
        ''' Computer, User and Log below each return their provider's instance.
        ''' </summary>
        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Computer() As Global.Microsoft.VisualBasic.Devices.Computer
            Get
                Return s_Computer.GetInstance()
            End Get
        End Property

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property User() As Global.Microsoft.VisualBasic.ApplicationServices.User
            Get
                Return s_User.GetInstance()
            End Get
        End Property

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Log() As Global.Microsoft.VisualBasic.Logging.Log
            Get
                Return s_Log.GetInstance()
            End Get
        End Property

        <Global.System.Diagnostics.CodeAnalysis.SuppressMessageAttribute("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")>
        Friend ReadOnly Property Windows() As MyWindows
            <DebuggerHidden()>
            Get
                Return s_Windows.GetInstance()
            End Get
        End Property

        ''' <summary>
        ''' Holds one default instance per window type. Reading a property creates the window if
        ''' needed, and setting it to Nothing drops the reference, so the next read builds a new
        ''' window.
        ''' </summary>
        <EditorBrowsable(EditorBrowsableState.Never)>
        Friend NotInheritable Class MyWindows

            ''' <summary>
            ''' Per-thread set of window types whose constructor is running; it starts as Nothing on
            ''' each thread.
            ''' </summary>
            <ThreadStatic()> Private Shared s_WindowBeingCreated As Hashtable

            <DebuggerHidden()>
            Private Shared Function Create__Instance__(Of T As {New, Global.System.Windows.Window})(ByVal Instance As T) As T
                If Instance Is Nothing Then
                    If s_WindowBeingCreated IsNot Nothing Then
                        If s_WindowBeingCreated.ContainsKey(GetType(T)) Then
                            Throw New InvalidOperationException("The window cannot be accessed via My.Windows from the Window constructor.")
                        End If
                    Else
                        ' Created on the first creation attempt on this thread.
                        s_WindowBeingCreated = New Hashtable()
                    End If
                    ' The ContainsKey check above keeps this Add from meeting a duplicate key.
                    s_WindowBeingCreated.Add(GetType(T), Nothing)
                    Try
                        Return New T()
                    Finally
                        s_WindowBeingCreated.Remove(GetType(T))
                    End Try
                Else
                    Return Instance
                End If
            End Function

            <DebuggerHidden()>
            Private Sub Dispose__Instance__(Of T As Global.System.Windows.Window)(ByRef instance As T)
                instance = Nothing
            End Sub

            <DebuggerHidden()>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Sub New()
                MyBase.New
            End Sub

            ''' <summary>
            ''' These members only forward to the base class and are hidden from the editor.
            ''' </summary>
            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Overrides Function Equals(ByVal o As Object) As Boolean
                Return MyBase.Equals(o)
            End Function

            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Overrides Function GetHashCode() As Integer
                Return MyBase.GetHashCode
            End Function

            <EditorBrowsable(EditorBrowsableState.Never)>
            Friend Overloads Function [GetType]() As Global.System.Type
                Return GetType(MyWindows)
            End Function

            <EditorBrowsable(EditorBrowsableState.Never)>
            Public Overrides Function ToString() As String
                Return MyBase.ToString
            End Function

            ''' <summary>
            ''' The getter builds an Arun on first read. The setter is a no-op for the current
            ''' instance, throws for any other non-Nothing value, and clears the field for Nothing,
            ''' so My.Windows.Arun = Nothing followed by a read yields a new Arun.
            ''' </summary>
            Public Property Arun As 易字帖.Arun
                <DebuggerHidden()>
                Get
                    Me.m_Arun = Create__Instance__(Me.m_Arun)
                    Return Me.m_Arun
                End Get
                Set
                    If Value Is Me.m_Arun Then Return
                    If Value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Me.Dispose__Instance__(Me.m_Arun)
                End Set
            End Property
            ''' <summary>
            ''' Public backing field; assigning it directly skips the setter's Nothing-only check.
            ''' </summary>
            <EditorBrowsable(EditorBrowsableState.Never)> Public m_Arun As 易字帖.Arun

            ''' <summary>
            ''' Same lazy-create and reset-to-Nothing rules as Arun, for MainWindow.
            ''' </summary>
            Public Property MainWindow As MainWindow
                <DebuggerHidden()>
                Get
                    Me.m_MainWindow = Create__Instance__(Me.m_MainWindow)
                    Return Me.m_MainWindow
                End Get
                Set
                    If Value Is Me.m_MainWindow Then Return
                    If Value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Me.Dispose__Instance__(Me.m_MainWindow)
                End Set
            End Property
            <EditorBrowsable(EditorBrowsableState.Never)> Public m_MainWindow As MainWindow

            ''' <summary>
            ''' Same rules, for SelectRun.
            ''' </summary>
            Public Property SelectRun As SelectRun
                <DebuggerHidden()>
                Get
                    Me.m_SelectRun = Create__Instance__(Me.m_SelectRun)
                    Return Me.m_SelectRun
                End Get
                Set
                    If Value Is Me.m_SelectRun Then Return
                    If Value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Me.Dispose__Instance__(Me.m_SelectRun)
                End Set
            End Property
            <EditorBrowsable(EditorBrowsableState.Never)> Public m_SelectRun As SelectRun

            ''' <summary>
            ''' Same rules, for Win11.
            ''' </summary>
            Public Property Win11 As Win11
                <DebuggerHidden()>
                Get
                    Me.m_Win11 = Create__Instance__(Me.m_Win11)
                    Return Me.m_Win11
                End Get
                Set
                    If Value Is Me.m_Win11 Then Return
                    If Value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Me.Dispose__Instance__(Me.m_Win11)
                End Set
            End Property
            <EditorBrowsable(EditorBrowsableState.Never)> Public m_Win11 As Win11

            ''' <summary>
            ''' Same rules, for Window1.
            ''' </summary>
            Public Property Window1 As Window1
                <DebuggerHidden()>
                Get
                    Me.m_Window1 = Create__Instance__(Me.m_Window1)
                    Return Me.m_Window1
                End Get
                Set
                    If Value Is Me.m_Window1 Then Return
                    If Value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Me.Dispose__Instance__(Me.m_Window1)
                End Set
            End Property
            <EditorBrowsable(EditorBrowsableState.Never)> Public m_Window1 As Window1

            ''' <summary>
            ''' Same rules, for 模板测试.
            ''' </summary>
            Public Property 模板测试 As 模板测试
                <DebuggerHidden()>
                Get
                    Me.m_模板测试 = Create__Instance__(Me.m_模板测试)
                    Return Me.m_模板测试
                End Get
                Set
                    If Value Is Me.m_模板测试 Then Return
                    If Value IsNot Nothing Then Throw New ArgumentException("Property can only be set to Nothing")
                    Me.Dispose__Instance__(Me.m_模板测试)
                End Set
            End Property
            <EditorBrowsable(EditorBrowsableState.Never)> Public m_模板测试 As 模板测试

        End Class

    End Module

End Namespace
