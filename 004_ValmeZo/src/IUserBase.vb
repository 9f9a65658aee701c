''' <summary>
''' A user or a group of a user repository (Active Directory, local groups...).
''' </summary>
Public Interface IUserBase

    Property Name As String

End Interface
