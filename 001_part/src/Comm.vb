Imports CyvoTo

Module Comm
    Public uInfo As New User
    ''' <summary>
    ''' Computed once when the module is first used, then shared by all callers.
    ''' </summary>
    Public ClientId As String = New MachineId().GetId
    Public Proxy As String = ""
End Module
