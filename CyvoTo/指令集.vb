''' <summary>
''' The answers a prompt gives back (FenmetraControls.Msg.保存 and the like).
''' </summary>
Public Enum 指令集
    取消 = 0
    保存 = 1
    放弃 = 2
End Enum
