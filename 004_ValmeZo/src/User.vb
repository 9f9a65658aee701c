''' <summary>
''' User record with FullName exposed through IUser and a Name outside it.
''' </summary>
Public Class User
    Implements IUser
    Public Property FullName As String Implements IUser.FullName

    Public Property Name As String

    Public Sub New()
    End Sub
End Class
