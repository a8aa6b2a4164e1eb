' Stand-in for the maker's sign-in, licence and payment services (Api, Proxy, Weixin, donate).
' Nothing here reaches a server: the licence check always refuses, the account is unpaid and
' unbound, the reseller code is empty. Nothing lets a start, setting or date pass them.
Imports CyvoTo
Imports FenmetraPanel.模板

Public Class Api
    Public Property Cid As String = ""
    Public Property Start As Long
    Public Property Test As String = ""
    ''' <summary>Trial request: "-1" cancel, "0" none, "1" apply.</summary>
    Public Property SY As String = "0"
    Public Event ReLock(b As Boolean)
    Public Event ReUid(s As User)

    ''' <summary>The online ping: sends nothing.</summary>
    Public Sub 运行(state As Object)
    End Sub

    ''' <summary>The licence check: always refuses.</summary>
    Public Sub 校验(state As Object)
        RaiseEvent ReLock(False)
    End Sub

    ''' <summary>The account: unpaid (Vtype 0) and unbound.</summary>
    Public Sub 授权(state As Object)
        RaiseEvent ReUid(New User With {.SoftId = Cid, .Vtype = 0, .Bind = False})
    End Sub
End Class

Public Class Proxy
    Public Event ReProXY(s As String)

    ''' <summary>The reseller lookup: no reseller.</summary>
    Public Sub Id(state As Object)
        RaiseEvent ReProXY("")
    End Sub
End Class

''' <summary>The WeChat binding dialog; closing it hides it and reports "WxClose".</summary>
Public Class Weixin
    Inherits 对话窗
    Public Property Bind As Boolean
    Public Property [Type] As String = ""
    Public Property Proxy As String = ""
    Public Event ReAction(a As String)

    Protected Overrides Sub OnClosing(e As ComponentModel.CancelEventArgs)
        MyBase.OnClosing(e)
        RaiseEvent ReAction("WxClose")
    End Sub
End Class

''' <summary>The payment and version dialog.</summary>
Public Class donate
    Inherits Window
    Public Enum 类型
        机构版
        _升级付费
        版本
    End Enum
    Public Property ProxyId As String = ""
    Public Property Cid As String = ""
    Public Property Fid As String = ""
    Public Property [Type] As 类型 = 类型.版本
    Public Property 版本 As 软件版本
    Public Property VerStr As String = ""
    Public Property 代理 As String = ""
    Public Event ReAction(a As String)
End Class
