''' <summary>
''' Two save-as destinations, numbered 0 and 1 in declared order.
''' </summary>
Public Enum SaveAsMode
    Local
    RegisteredServer
End Enum
