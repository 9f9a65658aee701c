Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Module ExtensionesDeUsuarios
   <Extension>
   Public Function TryGruposDe(parentGroup As IUserGroup, userName As String) As IEnumerable(Of String)
      Return [Try](Function() GruposDe(parentGroup, userName), New List(Of String))
   End Function

   ''' <summary>Lista de grupos que son padres del usuario <c>parentGroup</c>. Asume que hay nombres de usuario únicos en la base</summary>
   ''' <remarks>Si userBase es de tipo IActiveDirectoryGroup o si userName incluye \ (indique usuario en la forma 'dominio\usuario'),
   ''' carga grupos desde cache en base de datos</remarks>
   <Extension>
   Public Function GruposDe(parentGroup As IUserGroup, userName As String) As IEnumerable(Of String)
      If parentGroup Is Nothing Or userName Is Nothing Then
         ' nota: Buscar datos inválidos sólo suele suceder con grupos padres falsos, para hacer pruebas unitarias
         Return {}
      ElseIf parentGroup.MatchName(userName) Then
         ' nota: Para tener en cuenta las excepciones que agreguen los grupos, ponemos al parentGroup en la lista de grupos. Pero no a un padre.
         Return {parentGroup.Name}
      ElseIf TypeOf parentGroup Is IActiveDirectoryGroup Then
         Dim accountName As String = userName.Split("\").Last
         Dim gruposDelUsuario As IEnumerable(Of String) = parentGroup.Cast(Of IActiveDirectoryGroup).FindGroupsOf(accountName)
         If gruposDelUsuario.Count > 0 Then
            ' The result holds the user name as given, then its directory groups, then the parent.
            ' Distinct keeps the first of any duplicates.
            Return {userName}.Concat(gruposDelUsuario).Concat({parentGroup.Name}).Distinct.ToList
         Else
            Return {}
         End If
      Else
         Dim grupos As New List(Of String)
         For Each subGrupo In parentGroup.Users
            If TypeOf subGrupo Is IUserGroup Then
               grupos.AddRange(GruposDe(subGrupo, userName))
            ElseIf subGrupo.MatchName(userName) Then
               grupos.Add(subGrupo.Name)
            End If
         Next

         ' A nonzero count counts as True. Each level adds its own name only if the user was found
         ' below it. For example, user U in group B inside A gives [U, B, A].
         If grupos.Count Then
            grupos.Add(parentGroup.Name)
         End If
         Return grupos.Distinct.ToList
      End If
   End Function

   <Extension>
   Public Function Contains(parentGroup As IUserGroup, nombre As String) As Boolean
      ' "*" and "?" match any group, even Nothing.
      If nombre = "*" Or nombre = "?" Then
         Return True
      Else
         Return parentGroup IsNot Nothing _
            AndAlso (parentGroup.MatchName(nombre) _
            OrElse
            AllUsersBase(parentGroup).Any(Function(userBase) userBase.MatchName(nombre)))
      End If
   End Function

   <Extension>
   Public Function MatchName(userBase As IUserBase, name As String) As Boolean
      ' This comparison ignores case. A null name never matches.
      Return userBase.Name.ToUpperInvariant.Equals(name?.ToUpperInvariant)
   End Function

   <Extension>
   Public Iterator Function AllUsersBase(parentGroup As IUserGroup) As IEnumerable(Of IUserBase)
      For Each subGrupo In parentGroup.Users
         Yield subGrupo
         If TypeOf subGrupo Is IUserGroup Then
            ' Below the first level, only IUser items are yielded, through AllUsers, which removes
            ' duplicate names within that subgroup.
            For Each subUser In AllUsers(subGrupo)
               Yield subUser
            Next
         End If
      Next
   End Function

   <Extension>
   Public Iterator Function AllUsers(parentGroup As IUserGroup) As IEnumerable(Of IUser)
      ' Names are compared here with case, unlike MatchName. The first user with a given name
      ' wins.
      Dim nombresEmitidos As New HashSet(Of String)
      For Each subGrupo In parentGroup.AllUsersBase
         If TypeOf subGrupo Is IUser AndAlso
            Not nombresEmitidos.Contains(subGrupo.Name) Then
               nombresEmitidos.Add(subGrupo.Name)
               Yield subGrupo
         End If
      Next
   End Function
End Module
