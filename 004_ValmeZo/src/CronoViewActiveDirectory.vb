' Exposes the current user's Active Directory groups and users through ICronoViewActiveDirectory.
' FindGroup resolves a group name: an empty name gives the current user's root group, and a failed
' lookup gives Nothing through [Try]. The list methods then return empty sequences rather than
' Nothing. Group membership is resolved by name within the root group's hierarchy.
Imports System.DirectoryServices
Imports System.Security.Claims
Imports System.Security.Principal
Imports Crono.Sql

Public Class CronoViewActiveDirectory
    Implements ICronoViewActiveDirectory

    Public ReadOnly Property CurrentUserName As String Implements ICronoViewActiveDirectory.CurrentUserName
        Get
            Return Device.UserName
        End Get
    End Property

    Public ReadOnly Property Root As IActiveDirectoryGroup Implements ICronoViewActiveDirectory.Root
        Get
            Return ActiveDirectory.CurrentUserRootGroup
        End Get
    End Property

    ''' <summary>
    ''' Treats an empty or null name as the root group.
    ''' </summary>
    Private Function FindGroup(groupName As String) As ActiveDirectoryGroup
        If groupName.IsNullOrEmpty Then
            Return ActiveDirectory.CurrentUserRootGroup
        Else
            Return [Try](Of ActiveDirectoryGroup)(Function() ActiveDirectory.FindGroup(groupName), Nothing)
        End If
    End Function

    Public Function ActiveDirectoryUsers(groupName As String) As IEnumerable(Of IActiveDirectoryUser) Implements ICronoViewActiveDirectory.ActiveDirectoryUsers
        Dim group = FindGroup(groupName)

        ' Distinct removes users that appear more than once in the group's AllUsers.
        Return (group?.AllUsers.Distinct()).EmptyIfNull().Cast(Of IActiveDirectoryUser)()
    End Function

    Public Function ActiveDirectoryGroups(groupName As String) As IEnumerable(Of IActiveDirectoryGroup) Implements ICronoViewActiveDirectory.ActiveDirectoryGroups
        Dim group = FindGroup(groupName)

        ' A group that cannot be found yields an empty sequence.
        Return (group?.AllGroups).EmptyIfNull()
    End Function

    Public Function ActiveDirectoryMyGroups() As IEnumerable(Of IActiveDirectoryGroup) Implements ICronoViewActiveDirectory.ActiveDirectoryMyGroups
        Return ActiveDirectoryUserGroups(Device.UserName)
    End Function

    ''' <summary>
    ''' Returns only groups found in the root group's AllGroups whose names appear in GruposDe for
    ''' this user.
    ''' </summary>
    Public Function ActiveDirectoryUserGroups(username As String) As IEnumerable(Of IActiveDirectoryGroup) Implements ICronoViewActiveDirectory.ActiveDirectoryUserGroups
        Dim rootGroup = ActiveDirectory.CurrentUserRootGroup
        Dim groupsNames = rootGroup.GruposDe(username)

        Return rootGroup.AllGroups.
                    Where(Function(g) groupsNames.Contains(g.Name)).
                    Cast(Of IActiveDirectoryGroup)()
    End Function
End Class
