''' <summary>
''' A person of a user repository.
''' </summary>
Public Interface IUser

    Property FullName As String

End Interface
