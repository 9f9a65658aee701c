' Tree node for a directory user, labelled with the name plus the full name in parentheses, whose
' only command lists the user's groups.
Imports ValmeZo
Imports ValmeZo.Language

Public Class NodoUsuarioActiveDirectory
    Inherits Nodo
    Public ReadOnly User As ActiveDirectoryUser

    Private ReadOnly ShowGroupsCommand As New Comando(Literals.ShowGroups, Sub() ShowGroups)

    Public Sub New(user As ActiveDirectoryUser)
        Me.User = user
        Texto = $"{user.Name} ({user.FullName})"
        Icono = Recursos.BitmapImage("/Resources/img/16x16/user1.png")
        Comandos = {ShowGroupsCommand}
    End Sub

    Private Sub ShowGroups()
        Dim grupos As List(Of String) = ActiveDirectory.GroupsOf(User.Name).ToList
        If grupos.Count = 0 Then
            UserInteraction.Box(Literals.TheUsesDoesNotBelongToAnyGroup)
        Else
            ' Except drops any entry equal to the user name and also removes duplicate group
            ' names.
            UserInteraction.Box($"{String.Join(vbNewLine, grupos.Except({User.Name}))}")
        End If
    End Sub
End Class
