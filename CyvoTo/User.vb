''' <summary>
''' The account of this copy of the program, as the account service returns it.
''' </summary>
Public Class User
    Public Property SoftId As String = ""
    Public Property WeixinId As String = ""
    ''' <summary>
    ''' True once the account is bound to a WeChat id.
    ''' </summary>
    Public Property Bind As Boolean = False
    ''' <summary>
    ''' The paid version: 0 basic, 1 family, 2 professional, 4 trial, 5 beta.
    ''' </summary>
    Public Property Vtype As Integer = 0
    ''' <summary>
    ''' Unix time until which the account's own templates stay valid.
    ''' </summary>
    Public Property Ux As Long = 0
    ''' <summary>
    ''' Comma-separated template names this account may use.
    ''' </summary>
    Public Property Allow As String = ""
    Public Property Other As String = ""
    Public Property MyVer As Integer = 0
    Public Property PubVer As String = ""
    Public Property Msg As String = ""
    ''' <summary>
    ''' Trials left.
    ''' </summary>
    Public Property ST As Integer = 0
End Class
