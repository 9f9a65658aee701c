''' <summary>
''' Named group with a path and a member list that starts empty.
''' </summary>
Public Class UserGroup
    Implements IUserGroup

    Public Property Name As String Implements IUserGroup.Name

    Public Property Path As String Implements IUserGroup.Path
    Public Property Users As List(Of IUserBase) Implements IUserGroup.Users

    Sub New()
        Me.Users = New List(Of IUserBase)
    End Sub

End Class
