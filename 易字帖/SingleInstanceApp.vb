Imports System.Windows
Imports System.Windows.Threading
Imports Microsoft.VisualBasic.ApplicationServices
Public Class SingleInstanceApp
    Inherits WindowsFormsApplicationBase

    Public Sub New()
        ' 设置程序为单实例  
        Me.IsSingleInstance = True
    End Sub

    ' 重写OnStartup方法 默认为窗体方式启动   
    Protected Overrides Function OnStartup(eventArgs As Microsoft.VisualBasic.ApplicationServices.StartupEventArgs) As Boolean
        Dim MyApp As New Application
        Dim mainWindow1 As New MainWindow
        MyApp.Run(mainWindow1)
        ' Run returns when the window closes. False ends the start here, since the base class has
        ' no main form of its own to run.
        MyBase.OnStartup(eventArgs)
        Return False
    End Function

    ' 重写OnStartupNext 为第二次启动实例时要处理的操作  
    Protected Overrides Sub OnStartupNextInstance(eventArgs As StartupNextInstanceEventArgs)
        System.Windows.MessageBox.Show("程序已经在运行")
    End Sub

End Class
