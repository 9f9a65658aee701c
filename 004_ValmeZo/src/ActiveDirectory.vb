Imports System.DirectoryServices.ActiveDirectory
Imports Sydadex.Sql

Public MustInherit Class ActiveDirectory
    Implements Sql.IStatic

    ''' <summary>
    ''' Shared initializers run in declaration order on first use of the type, so the forest lookup
    ''' happens before the computer-domain lookup, and neither is repeated.
    ''' </summary>
    Private Shared _Forest As Forest = GetForest()
    Private Shared _ComputerDomain As Domain = GetComputerDomain()

    Private Shared ReadOnly Property Forest As Forest
        Get
            Return _Forest
        End Get
    End Property

    Private Shared ReadOnly Property ComputerDomain As Domain
        Get
            Return _ComputerDomain
        End Get
    End Property

    Public Shared ReadOnly Property ComputerDomainName As String
        Get
            ' On a machine with no computer domain this returns the machine name, matching the
            ' WinNT fallback used by RootPath.
            Return If(ComputerDomain Is Nothing, Device.ComputerName, ComputerDomain.Name)
        End Get
    End Property

    Public Shared ReadOnly Property ForestName As String
        Get
            Return Forest?.Name
        End Get
    End Property


    Public Shared ReadOnly Property ForestDomains As IEnumerable(Of String)
        Get
            ' Returns Nothing when Forest is Nothing, which happens when the lookup failed.
            Return Forest?.Domains.
                Cast(Of Domain).
                Select(Function(d) d.Name)
        End Get
    End Property

    Public Shared Function GetFullyQualifiedName(friendlyDomainName As String) As String
        If ComputerDomain Is Nothing Then Return Nothing
        ' Domain.GetDomain resolves a friendly name such as CONTOSO to its DNS name; the Using
        ' block disposes the Domain object once the name has been read.
        Using D = Domain.GetDomain(New DirectoryContext(DirectoryContextType.Domain, friendlyDomainName))
            Return D.Name
        End Using
    End Function

    Public Shared Function GetLdapPath(friendlyDomainName As String) As String
        If friendlyDomainName Is Nothing Then Return RootPath
        If ComputerDomain Is Nothing Then Return RootPath

        ' "?" and "*" act as wildcards that select the machine's own root instead of a named
        ' domain.
        If friendlyDomainName = "?" Or friendlyDomainName = "*" Then Return RootPath

        Return $"LDAP://{GetFullyQualifiedName(friendlyDomainName)}"
    End Function

    Public Shared ReadOnly Property RootPath As String
        Get
            Return If(ComputerDomain Is Nothing, $"WinNT://{Device.ComputerName}", $"LDAP://{ComputerDomain.Name}")
        End Get
    End Property

    Public Shared ReadOnly Property CurrentUserRootGroup As ActiveDirectoryGroup
        Get
            Return Sql.CoreModule.Try(Function() GetRootGroup(RootPath))
        End Get
    End Property
    Public Shared ReadOnly Property FindGroup(commonName As String) As ActiveDirectoryGroup
        Get
            If commonName.Contains("//") Then Return New ActiveDirectoryGroup(commonName)

            Dim Found = CurrentUserRootGroup.AllGroups.FirstOrDefault(Function(g) g.Name = commonName)

            If Found IsNot Nothing Then Return Found

            ' Example distinguished name that is inserted into the error message to show the user
            ' the expected format.
            Dim DN = "LDAP://cn=Jane Doe,ou=Consultants,ou=colleague,dc=contoso,dc=example"
            Throw New SydadexException(String.Format(Language.Literals.GroupNotFoundTryUsingTheDistinguishedNamesOrFullPathParameterBetweenParentheses, DN))
        End Get
    End Property

    Public Shared Function GetUserRootGroup(user As String) As ActiveDirectoryGroup

        Return DicUsers.GetOrAdd(user, Function() GetRootGroup(GetLdapPath(GetDomainName(user))))
    End Function

    Public Shared Function GetDomainName(user As String) As String

        ' Only the part before the first backslash is used as the domain.
        If user.Contains("\") = False Then Return Nothing

        Return user.Split("\").First
    End Function

    Private Shared ReadOnly DicUsers As New Concurrent.ConcurrentDictionary(Of String, ActiveDirectoryGroup)
    ''' <summary>
    ''' DicRoots is keyed by path, so users from the same domain share one group instance. DicUsers
    ''' only stores values taken from DicRoots.
    ''' </summary>
    Private Shared ReadOnly DicRoots As New Concurrent.ConcurrentDictionary(Of String, ActiveDirectoryGroup)

    Private Shared Function GetRootGroup(path As String) As ActiveDirectoryGroup

        Return DicRoots.GetOrAdd(path, Function() New ActiveDirectoryGroup(path))
    End Function

    Public Shared Function GroupsOf(user As String) As IEnumerable(Of String)
        Return GetUserRootGroup(user).GruposDe(user)
    End Function

    Public Shared Sub ForgiveGroupsAndUsers()
        ' Going through DicRoots is enough, because every group cached in DicUsers is also one of
        ' these instances.
        For Each K In DicRoots.Values

            K.ForgiveGroupsAndUsers()
        Next
    End Sub

    Private Shared Function GetForest() As Forest
        Return Sql.CoreModule.Try(Function() System.DirectoryServices.ActiveDirectory.Forest.GetCurrentForest(), Nothing)
    End Function

    Private Shared Function GetComputerDomain() As Domain
        Return Sql.CoreModule.Try(Function() Domain.GetComputerDomain(), Nothing)
    End Function

    Public Shared ReadOnly Property RootDse As String
        Get
            Try
                ' rootDSE reports the default naming context, for example dc=contoso,dc=example,
                ' and that value is turned into an LDAP path. Any failure gives Nothing.
                Using Entry As New DirectoryServices.DirectoryEntry("LDAP://rootDSE")
                    Dim NamingContext = CStr(Entry.Properties("defaultNamingContext").Value)
                    Return "LDAP://" & NamingContext
                End Using
            Catch ex As Exception
                Return Nothing
            End Try
        End Get
    End Property
End Class
