' Five message kinds, built only when the Sql compile constant is defined.
#If Sql Then
Public Enum MessageType
    [Info]
    [Error]
    [Warning]
    [Question]
    WarningQuestion
End Enum
#End If
