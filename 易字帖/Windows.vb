' Screens that My.Windows names and no file holds: each is a plain window.
Public Class SelectRun
    Inherits Window
End Class

Public Class Win11
    Inherits Window
End Class

Public Class 模板测试
    Inherits Window
End Class
