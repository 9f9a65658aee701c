' Wraps a directory entry, which is either an LDAP container or a local machine path, and exposes
' its child groups and users and the groups an account belongs to. Child groups, users and the
' combined IUserGroup list are built on first read and kept until ForgiveGroupsAndUsers clears
' them, along with the per-user membership cache. FindGroupsOf chooses by Path: LDAP paths search
' memberof and follow nested groups breadth-first, and other paths query the local machine's
' principals. LDAP group names are cut down to their first CN value with escapes removed.
Imports System.DirectoryServices
Imports System.Text
Imports System.Collections.Concurrent
Imports Sydadex.Sql
Imports System.DirectoryServices.AccountManagement
Imports System.Text.RegularExpressions

''' <summary>
''' Se apoya en DirectoryEntry.
''' </summary>
<SerializationPriority(SerializationPriorities.Default)>
Public Class ActiveDirectoryGroup
	Inherits ActiveDirectoryEntity
	Implements IUserGroup, IActiveDirectoryGroup

#Region "New"

	Public Sub New(de As DirectoryEntry)
		MyBase.New(de)
		' Copying the entry's path lets instances built from enumerated children answer
		' IsInActiveDirectory and DistinguishedName.
		Path = de.Path
	End Sub

	Public Sub New(miPath As String)
		Me.New(New DirectoryEntry(miPath))
		' Path must be set before IsInActiveDirectory is read below. The constructor taking a
		' DirectoryEntry sets Path from the entry.
		Path = miPath
		' Only non-LDAP paths take the local-machine branch of FindGroupsOf, so only they pay for
		' the warm-up.
		If Not IsInActiveDirectory Then 'SOLUCIONA problemas de PERFORMANCE
			FixPerformanceProblem()
		End If
	End Sub

#End Region


#Region "IUserGroup"

	Private _DomainPath As String
	Private Property Path As String Implements IUserGroup.Path
		Get
			Return _DomainPath
		End Get
		Set(value As String)
			_DomainPath = value
		End Set
	End Property

#End Region

#Region "Name"

	Public Overrides Property Name As String
		Get
			' Any failure reading the "name" attribute falls back to Path instead of propagating.
			Try
				Return CStr(DirEntry.Properties("name").Value)
			Catch ex As Exception
				Return Path
			End Try
		End Get
		Set(value As String)
			Throw New NotImplementedException
		End Set
	End Property

#End Region

#Region "Groups, Users"

	Private _Groups As List(Of ActiveDirectoryGroup)
	Public ReadOnly Property Groups As IEnumerable(Of ActiveDirectoryGroup)
		Get
			If _Groups Is Nothing Then
				' This enumerates directory children, not group members, keeping only group and
				' organizational unit classes ordered by path.
				_Groups = DirEntry.Children.Cast(Of DirectoryEntry).
					Where(Function(de) de.SchemaClassName.ToLower.IsIn({"group", "organizationalunit"})).
					OrderBy(Function(de) de.Path).
					Select(Function(de) New ActiveDirectoryGroup(de)).
					ToList
			End If
			Return _Groups
		End Get
	End Property

	Public ReadOnly Property AllGroups As IEnumerable(Of ActiveDirectoryGroup)
		Get
			' Each nested instance caches its own Groups, so repeated walks reuse the tree already
			' loaded.
			Return Groups.AllRecursive(Of ActiveDirectoryGroup)(Function(g As ActiveDirectoryGroup) g.Groups)
		End Get
	End Property

	Public ReadOnly Property GroupType As ActiveDirectoryGroupType
		Get
			Dim schema As String
			' Any exception reading the schema class, such as an entry that cannot be bound, maps
			' to Undefined.
			Try
				schema = DirEntry.SchemaClassName.ToLower
			Catch ex As Exception
				Return ActiveDirectoryGroupType.Undefined
			End Try

			If schema.Equals("group") Then Return ActiveDirectoryGroupType.Group
			If schema.Equals("organizationalunit") Then Return ActiveDirectoryGroupType.OrganizationalUnit
			If schema.Equals("computer") Then Return ActiveDirectoryGroupType.Computer
			Return ActiveDirectoryGroupType.Undefined
		End Get
	End Property

	Private _Users As List(Of ActiveDirectoryUser)
	Public ReadOnly Property Users As IEnumerable(Of ActiveDirectoryUser)
		Get
			If _Users Is Nothing Then
				' A group lists its members through the ADSI "Members" call, while an
				' organizational unit lists the user objects directly beneath it.
				Select Case GroupType
					Case ActiveDirectoryGroupType.Group
						_Users = CType(DirEntry.Invoke("Members"), IEnumerable).Cast(Of Object).
							Select(Function(o) New With {.o = o, .de = New DirectoryEntry(o)}).
							Where(Function(a) a.de.SchemaClassName.ToLower = "user").
							Select(Function(a) New ActiveDirectoryUser(a.de)).
							ToList
					Case ActiveDirectoryGroupType.OrganizationalUnit
						_Users = DirEntry.Children.Cast(Of DirectoryEntry).
							Where(Function(de) de.SchemaClassName.ToLower = "user").
							Select(Function(de) New ActiveDirectoryUser(de)).
							ToList
					Case Else 'ActiveDirectoryGroupType.Computer, ActiveDirectoryGroupType.Undefined
						' This returns an empty array without caching, so computers and undefined
						' entries re-check GroupType on every read.
						Return {}
				End Select
			End If
			Return _Users
		End Get
	End Property

#End Region

#Region "IUserGroup"
	Private _AllEntries As List(Of IUserBase)
	Private _LastCached As Date?
	''' <summary>
	''' Groups come first, then users, and LastCached records when the combined list was built.
	''' </summary>
	Private Property AllEntries As List(Of IUserBase) Implements IUserGroup.Users
		Get
			If _AllEntries Is Nothing Then
				_AllEntries = New List(Of IUserBase)
				_AllEntries.AddRange(Groups)
				_AllEntries.AddRange(Users)
				_LastCached = Date.Now
			End If
			Return _AllEntries
		End Get
		Set(value As List(Of IUserBase))
			Throw New NotImplementedException
		End Set
	End Property

	Function LastCached() As Date?
		Return _LastCached
	End Function

	''' <summary>
	''' After this, the next read of Groups, Users or the IUserGroup list reloads from the
	''' directory, and nested instances are dropped along with _Groups.
	''' </summary>
	Sub ForgiveGroupsAndUsers()
		_Groups = Nothing
		_Users = Nothing
		_AllEntries = Nothing
		_LastCached = Nothing

		GroupsForUsers.Clear()
	End Sub

	Function UserGroupsCachedCount() As Integer
		Return GroupsForUsers.Count
	End Function
#End Region

#Region "FindGroupsOf"

	''' <summary>
	''' dictionary para guardar los usuarios y los grupos a los que pertenecen (para ganar performance)
	''' </summary>
	Dim GroupsForUsers As New ConcurrentDictionary(Of String, IEnumerable(Of String))

	Function FindGroupsOf(userName As String) As IEnumerable(Of String) Implements IActiveDirectoryGroup.FindGroupsOf
		' Results are cached per exact userName string, and because failures return empty lists,
		' those empty lists stay cached until ForgiveGroupsAndUsers. GetOrAdd may run the factory
		' more than once under concurrent calls for the same key.
		Return GroupsForUsers.GetOrAdd(userName,
			Function()
				If IsInActiveDirectory Then
					Return FindActiveDirectoryGroupsOfUser(userName)
				Else
					Return TryFindLocalGroupsOf(userName)
				End If
			End Function
		)
	End Function

	ReadOnly Property IsInActiveDirectory As Boolean
		Get
			Return Me.Path.StartsWith("LDAP://")
		End Get
	End Property
#End Region

#Region "IActiveDirectoryGroup"

	Private Property GroupTypeName As String Implements IActiveDirectoryGroup.GroupType
		Get
			Return Me.GroupType.ToString
		End Get
		Set(value As String)
			Throw New NotImplementedException
		End Set
	End Property

	Property DistinguishedName As String Implements IActiveDirectoryGroup.DistinguishedName
		Get
			Return Path
		End Get
		Set(value As String)
			Throw New NotImplementedException
		End Set
	End Property

#End Region

#Region "Active Directory - Busqueda de grupo a los que pertenece un usuario"

	''' <summary>
	''' These are the characters whose backslash escape NormalizeActiveDirectoryName removes.
	''' </summary>
	Private Shared ActiveDirectoryScapedCharacters As IEnumerable(Of Char) = New Char() {","c, "\"c, "#"c, "+"c, "<"c, ">"c, ";"c, """"c, "="c}

	Function UserSearchMembers(accountName As String, Optional thowifFail As Boolean = False) As IEnumerable(Of String)
		Return ActiveDirectorySearchMembers("User", accountName, thowifFail)
	End Function

	Private Function GroupSearchMembers(accountName As String, Optional thowifFail As Boolean = False) As IEnumerable(Of String)
		Return ActiveDirectorySearchMembers("Group", accountName, thowifFail)
	End Function

	Private Function ActiveDirectorySearchMembers(objectCategory As String, accountName As String, thowifFail As Boolean) As IEnumerable(Of String)
		Try
			' For example, accountName "a*b" gives (&(objectCategory=User)(samAccountName=a\2ab)).
			Dim filter As String = String.Format("(&(objectCategory={0})(samAccountName={1}))", objectCategory, EscapeLdapFilterValue(accountName))
			' The search is rooted at this entry, so only accounts under this container are found.
			Using searcher As New DirectorySearcher(DirEntry, filter)
				Dim searchResult As SearchResult = searcher.FindOne
				If searchResult IsNot Nothing Then
					Dim member As Object
					Using resultEntry As DirectoryEntry = searchResult.GetDirectoryEntry
						member = resultEntry.Properties("memberof").Value
					End Using
					Dim lst As New List(Of String)

					' A single group comes back as a String and several as a collection, while a
					' null memberof adds nothing.
					If TypeOf member Is String Then
						lst.Add(CStr(member))
					ElseIf TypeOf member Is IEnumerable Then
						lst.AddRange(CType(member, IEnumerable).Cast(Of String))
					End If

					Return lst.Select(Function(g) NormalizeActiveDirectoryName(g)).ToList
				End If
			End Using
		Catch ex As Exception
			' Without thowifFail, any error gives the same empty result as an account that was not
			' found.
			If thowifFail Then Throw
		End Try
		Return {}
	End Function

	''' <summary>
	''' Escaping is done one character at a time, so the backslashes it adds are never escaped
	''' again. A null value is returned unchanged.
	''' </summary>
	Private Shared Function EscapeLdapFilterValue(value As String) As String
		If value Is Nothing Then Return value
		Dim sb As New StringBuilder
		For Each ch As Char In value
			Select Case ch
				Case "\"c
					sb.Append("\5c")
				Case "*"c
					sb.Append("\2a")
				Case "("c
					sb.Append("\28")
				Case ")"c
					sb.Append("\29")
				Case ChrW(0)
					sb.Append("\00")
				Case Else
					sb.Append(ch)
			End Select
		Next
		Return sb.ToString
	End Function

	Public Shared Function NormalizeActiveDirectoryName(adName As String) As String
		' For example, "CN=Sales\, East,OU=Groups,DC=x" captures "Sales\, East", which the loop
		' turns into "Sales, East". Input not starting with "CN=" is only unescaped.
		Dim ret As String = Regex.Replace(adName, "^CN=((?:\\.|[^,\\])+).+$", "$1")
		For Each c In ActiveDirectoryScapedCharacters
			ret = ret.Replace(String.Format("\{0}", c), c)
		Next
		Return ret
	End Function

	Function FindActiveDirectoryGroupsOfUser(accountName As String, Optional thowifFail As Boolean = False) As IEnumerable(Of String)
		Dim groups = UserSearchMembers(accountName, thowifFail)
		' The direct groups are followed by their closure through nested groups.
		Return groups.Concat(FindActiveDirectoryGroupsOfGroups(groups, thowifFail)).ToList
	End Function


	''' <summary>
	''' This is a breadth-first walk where ret is the visited set. With A in B and B in A, the queue
	''' [A] yields A, then B, then skips A, so the walk ends.
	''' </summary>
	Function FindActiveDirectoryGroupsOfGroups(groups As IEnumerable(Of String), Optional thowifFail As Boolean = False) As IEnumerable(Of String)
		Dim queue As New Queue(Of String)(groups)
		Dim ret As New List(Of String)
		While queue.IsNotEmpty
			Dim unGrupo = queue.Dequeue
			If Not ret.Contains(unGrupo) Then
				ret.Add(unGrupo)
				' Each name is looked up as a group samAccountName under this entry.
				For Each g In GroupSearchMembers(unGrupo, thowifFail)
					queue.Enqueue(g)
				Next
			End If
		End While
		Return ret
	End Function

#End Region

#Region "Miembros en equipos locales"

	Private Function TryFindLocalGroupsOf(username As String) As IEnumerable(Of String)
		' An empty sequence is passed as the fallback to [Try].
		Return [Try](Function() FindLocalGroupsOf(username), {})
	End Function

	Private Function FindLocalGroupsOf(username As String) As IEnumerable(Of String)
		' The UserPrincipal with only SamAccountName set is the query-by-example filter for the
		' machine store search.
		Using ctx As New PrincipalContext(ContextType.Machine), usr As New UserPrincipal(ctx) With {.SamAccountName = username}

			Using pc As New PrincipalSearcher(usr), res As UserPrincipal = pc.FindOne

				res?.GetUnderlyingObjectType()

				' If the user is not found, res is Nothing and the chained call yields Nothing
				' instead of throwing.
				Return (res?.GetGroups.Select(Function(g) g.SamAccountName)).EmptyIfNull.ToList
			End Using
		End Using
	End Function
#End Region


#Region "PERFORMANCE: cuando estoy en forms, no puedo usar ActiveDirectory.. la primera vez que hago un PrincipalSearcher se demora mucho.. lo hago para que no se demore mas adelante al usar esto realmente"
	''' <summary>
	''' Building and disposing the machine context and searcher is enough, and no query is run.
	''' </summary>
	Public Shared Sub FixPerformanceProblem()
		Using ctx As New PrincipalContext(ContextType.Machine), usr As New UserPrincipal(ctx)
			Using pc As New PrincipalSearcher(usr)
				'solo buscaom
			End Using
		End Using
	End Sub
#End Region

End Class
