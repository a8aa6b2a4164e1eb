Imports CyvoTo

Module Comm
    Public uInfo As New User
    ''' <summary>
    ''' Computed once when the module is first used, then shared by all callers.
    ''' </summary>
    Public ClientId As String = New MachineId().GetId
    Public Proxy As String = ""
    ''' <summary>
    ''' The account's version as the pages read it: 0 basic, 1 family, 2 professional.
    ''' </summary>
    Public Ver As Integer = 0

    ''' <summary>
    ''' The program's server, from the setting Base/Server; no host is built in.
    ''' </summary>
    Public ReadOnly Property Server As String
        Get
            Return Setting.Read("Base", "Server", "")
        End Get
    End Property
End Module

