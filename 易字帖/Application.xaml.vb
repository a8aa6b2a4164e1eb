''' <summary>
''' Declares the WPF application class, adding nothing to System.Windows.Application's inherited
''' behavior.
''' </summary>
Class Application
    Inherits System.Windows.Application
End Class
