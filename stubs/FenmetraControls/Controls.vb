' Stand-ins for FenmetraControls' controls (Waiting, FButton, MButton), the icon helper 常用,
' DefaultAsynNotify and Fenmetra.Utility.Statistics: plain WPF controls with the members the
' program sets.
Imports System.ComponentModel

''' <summary>
''' A busy sign with a line of text.
''' </summary>
Public Class Waiting
    Inherits UserControl

    Public Property Text As String
        Get
            Return CStr(Content)
        End Get
        Set(value As String)
            Content = value
        End Set
    End Property
End Class

''' <summary>
''' A button that shows one icon-font glyph.
''' </summary>
Public Class FButton
    Inherits Button

    Public Property Ico As String
        Get
            Return CStr(Content)
        End Get
        Set(value As String)
            Content = value
        End Set
    End Property

    Public Property FIcon As String
        Get
            Return Ico
        End Get
        Set(value As String)
            Ico = value
        End Set
    End Property
End Class

''' <summary>
''' A text button; the look properties keep what is set and apply to the button's own text.
''' </summary>
Public Class MButton
    Inherits Button

    Public Property IcoShow As Boolean = True
    Public Property Spacing As Double
    Public Property PressColor As Brush
    Public Property ColorOpacity As Double = 1
    Public Property IcoColor As Brush
    Public Property TextSpacing As Thickness

    Public Property Text As String
        Get
            Return CStr(Content)
        End Get
        Set(value As String)
            Content = value
        End Set
    End Property

    Public Property TextSize As Double
        Get
            Return FontSize
        End Get
        Set(value As Double)
            FontSize = value
        End Set
    End Property

    Public Property TextColor As Brush
        Get
            Return Foreground
        End Get
        Set(value As Brush)
            Foreground = value
        End Set
    End Property
End Class

Public Module 常用
    ''' <summary>
    ''' The glyph of an icon-font code point written in hex, e.g. "E665".
    ''' </summary>
    Public Function 图标输入(编码 As String) As String
        Return ChrW(Convert.ToInt32(编码, 16))
    End Function
End Module

Public Class DefaultAsynNotify
    Implements INotifyPropertyChanged
    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
End Class

Namespace Global.Fenmetra.Utility
    Public Class Statistics
        ''' <summary>
        ''' The key of a test build; an ordinary build has none.
        ''' </summary>
        Public Shared ReadOnly Property TestKey As String = ""
    End Class
End Namespace
