' Captures the current Windows user name, the matching directory user and that user's group names
' once, at construction.
Imports Crono.Sql

Public Class CurrentUserInfo

    Public Property WindowsUserName As String
    Public Property Groups As IEnumerable(Of String)
    Public Property ActiveDirectoryUser As ActiveDirectoryUser

    Public Sub New()
        Me.WindowsUserName = CurrentDomain.WindowsUserName

        Dim rootGroup = ActiveDirectory.CurrentUserRootGroup

        ' Picks the first user whose Name equals the Windows name exactly. The result is Nothing
        ' when no user matches.
        Me.ActiveDirectoryUser = rootGroup.AllUsers.
                    Select(Function(u) New With {u, .adUser = u.TryCast(Of ActiveDirectoryUser)()}).
                    Where(Function(a) a.adUser?.Name = Me.WindowsUserName).
                    Select(Function(a) a.adUser).
                    FirstOrDefault()

        Me.Groups = rootGroup.GruposDe(Me.WindowsUserName).ToList()
    End Sub
End Class
