' Keeps an in-memory set of entities tied to one data source and runs SQL text against it. Reads
' go through GetEntitiesOf, which builds a select via DB and runs it with ExecuteQuery. Any entity
' already held in DicEntities under the same primary-key filter is reused, so each row maps to one
' object. New or loaded entities join Entities through AddEntity, which marks them Added, and
' PendingChanges and AcceptChanges walk that list. Each statement is added to ExecutedSentences
' before it reaches Connection, so failed statements are logged too.
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public MustInherit Class Database
	Public Property Connection As IDataSource
	Public Property Dialect As SqlDialect
	Public Property IsReadOnly As Boolean = False

	Friend ReadOnly Property Entities As New List(Of Entity)
	''' <summary>
	''' Identity map keyed by the primary-key filter text from EntityType.DbFilter; entities reach
	''' it only when loaded by GetEntitiesOf.
	''' </summary>
	Friend ReadOnly Property DicEntities As New Dictionary(Of String, Entity)

	Public ReadOnly ExecutedSentences As New StringList

	Public Sub ExecuteNonQuery(cronoSql As String)
		ExecutedSentences.Add(cronoSql)
		Connection.ExecuteNonQuery(cronoSql)
	End Sub

	Public Function ExecuteNonQueryAndRetriveIdentity(cronoSql As String, Optional engine As EngineContext = Nothing) As Long
           engine = engine.IfIsNull(New EngineContext())
		ExecutedSentences.Add(cronoSql)
		Return Connection.ExecuteNonQueryAndRetriveIdentity(cronoSql)
	End Function

	Friend Function ExecuteQuery(cronoSql As String) As DataTable
		ExecutedSentences.Add(cronoSql)
		Try
               Return Connection.ExecuteQuery(cronoSql, Nothing)
           Catch ex as Exception
               ' Query failures are wrapped in CronoException, while the non-query methods let
               ' connection errors pass through as they are.
               Throw New CronoException(Language.Literals.UnexpectedErrorOccurredWhileExecutingQuery, ex, False)
           End Try
	End Function

	Public Function GetEntities(Of T As IEntity)(Optional filter As Object = Nothing) As IEnumerable(Of T)
		Return GetEntitiesOf(GetType(T), filter).Cast(Of T)
	End Function

	Public Function GetChildEntities(Of T As IEntity)(parents As IEnumerable(Of Entity),
															optional filter As String = Nothing) As IEnumerable(Of T)
		' The relation and child type come from the first parent, so an empty parents sequence
		' makes First throw, and all parents are taken to share that relation.
		Dim childRelation = parents.First.ChildRelation(Of T)
		Dim linkFilter = childRelation.ForeignKeyFilter(parents, filter)
		Dim childEntityType = childRelation.DeclaringType.ConcreteType
		Return GetEntitiesOf(childEntityType, linkFilter).Cast(Of T)
	End Function

	Public Function RowsCount(Of T As IEntity)(Optional filter As Object = Nothing) As Integer
		Return RowsCountOf(GetType(T), filter)
	End Function

	Public Function RowsCountOf(entityType As Type, Optional filter As Object = Nothing) As Integer
		Dim sql = DB.SelectCountOf(entityType, filter)
		Return ExecuteQuery(sql).FirstCellOrDefault
	End Function

	Public Function CreateEntity(Of T As IEntity)(Optional parent As Entity = Nothing) As T
		Return CreateEntityOf(GetType(T), parent)
	End Function

	Public Function CreateEntityOf(type As Type, Optional parent As Entity = Nothing) As IEntity
		Dim e As Entity
		' A constructor accepting the parent's type gets the parent directly; otherwise the child
		' is built empty and its relation property is set, a step that ?. skips when parent is
		' Nothing.
		If parent IsNot Nothing AndAlso type.HasConstructorOf(parent.GetType) Then
			e = type.Create(parent)
		Else
			e = type.Create(Nothing)
			parent?.ChildRelationOf(type).SetValue(e, parent)
		End If
		AddEntity(e)
		Return e
	End Function

	Friend Sub AddEntityToDictionary(key As String, entity As Entity)
		If DicEntities.ContainsKey(key) Then Throw New CronoException("PK repetida.")
		DicEntities.Add(key, entity)
	End Sub

	Public Function GetOrAdd(Of T As Entity)(entity As T) As T
		If entity.State <> DataRowState.Detached Then Throw New CronoException(Language.Literals.EntityAlreadyAssociatedWithDatabase)

		' The entity itself serves as the filter, and SingleOrDefault throws if more than one
		' stored row matches it.
		Dim d = GetEntities(Of T)(entity).SingleOrDefault
		If d Is Nothing Then
               AddEntity(entity)
               d = entity
		End If
           Return d
	End Function

	Public Sub AddEntity(entity As Entity)
		If entity.Database IsNot Nothing And entity.Database IsNot Me Then _
               Throw New CronoException(Language.Literals.ThisRecordBelongsAnotherDatabase)
		entity.Database = Me
		Entities.Add(entity)
		entity.State = DataRowState.Added
	End Sub

	Friend Sub RemoveEntity(entity As Entity)
		entity.Database = Nothing
		Entities.Remove(entity)
	End Sub

	Friend Function PendingChanges() As IEnumerable(Of Entity)
		Return Entities.Where(Function(entity) entity.State <> DataRowState.Unchanged)
	End Function

	Public Sub AcceptChanges()
		Dim current = PendingChanges.FirstOrDefault
		' PendingChanges is evaluated afresh on each pass rather than enumerated once, since
		' AcceptChanges may change states or the list; the loop ends only when no entity is left
		' outside Unchanged.
		While current IsNot Nothing
			current.AcceptChanges()
			current = PendingChanges.FirstOrDefault
		End While
	End Sub

	Public Sub DiscardChanges()
	End Sub

	Public Sub Deploy(Optional engine As EngineContext  = Nothing)
           engine = engine.IfIsNull(New EngineContext())
           Call New DeployDatabaseAction(Me).Execute(engine)
       End Sub

	''' <summary>
	''' As an iterator, nothing runs until enumeration starts, and enumerating again runs the query
	''' again.
	''' </summary>
	Public Iterator Function GetEntitiesOf(type As Type, Optional filter As Object = Nothing) As IEnumerable(Of Entity)
		Dim entityType = CType(type, EntityType)
		Dim sql = DB.SelectRowsOf(type, filter)
		Dim data As DataTable = ExecuteQuery(sql)
		Dim pkFields = entityType.PrimaryKeyColumns
		For Each row As DataRow In data.Rows
			Dim key = entityType.DbFilter(row, pkFields)
			' A row already held yields the existing instance rather than a fresh load.
			If DicEntities.ContainsKey(key) Then
			    Yield DicEntities(key)
			    Continue For
			End If

               Dim entity As Entity = CreateEntityOf(type, Nothing)
               entity.LoadData(row)
               AddEntityToDictionary(key, entity)
               Yield entity
           Next row
	End Function

   End Class
