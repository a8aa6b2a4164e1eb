' Stand-in for FenmetraControls.WindowBase, the maker's window base (its own title bar and menu
' are not to be had): a plain Window that carries the PowerEve event.
''' <summary>
''' The base of the program's main window. PowerEve hands on a title-bar command by name
''' ("CopyR", "Weixin", "Title", "UpLog", "UpSoft", "Shiyong", "uShiyong", "Donate").
''' </summary>
Public Class WindowBase
    Inherits Window

    Public Event PowerEve(s As String)
End Class
