' Base class for persisted entities that tracks each entity's state against its Database. LoadData
' fills properties and related entities from a DataRow, then marks the entity Unchanged. That step
' records its UpdateSentence text so later edits show up as Modified. AcceptChanges writes the row
' through SaveRowChanges. Foreign entities that are still Added are saved first, and when
' deleting, loaded children are processed before the parent. Child lookups merge rows queried from
' the database with in-memory entities that are not yet saved.
Imports System.Reflection
Imports ValmeZo.Language
Imports Sydadex.Sql

Public MustInherit Class Entity : Implements IEntity

#Region " Connection and State "

    Private _Database As Database
    ''' <summary>
    ''' Holds the UpdateSentence text captured when the entity became Unchanged; State compares the
    ''' current text with it to detect edits.
    ''' </summary>
    Private OriginalState As String
    ''' <summary>
    ''' Starts as Added, so a newly built entity is treated as an insert until LoadData or a save
    ''' marks it Unchanged.
    ''' </summary>
    Private LastKnownState As DataRowState = DataRowState.Added

    ''' ---------------------------------------------------------------------------------------------------
    ''' <summary> Base de Datos a la que pertenece la entidad. </summary>
    ''' <value> The database. </value>
    ''' ---------------------------------------------------------------------------------------------------
    Public Property Database As Database
        Get
            Return Me._Database
        End Get
        Set(ByVal value As Database)
            Me._Database = value
        End Set
    End Property

    ''' <summary>
    ''' With no Database the entity is Detached. An Unchanged entity whose current UpdateSentence
    ''' differs from the snapshot reports Modified. A read-only database never reports Modified
    ''' because no snapshot is taken for it.
    ''' </summary>
    Public Property State() As DataRowState
        Get
            If Me.Database Is Nothing Then
                Return DataRowState.Detached
            ElseIf Me.LastKnownState = DataRowState.Unchanged AndAlso Not Me.Database.IsReadOnly AndAlso OriginalState <> Me.UpdateSentence Then
                Return DataRowState.Modified
            Else
                Return Me.LastKnownState
            End If
        End Get
        Set(ByVal value As DataRowState)
            ' Needs a non-null Database. The snapshot is refreshed only when entering Unchanged,
            ' so it reflects the values at load or save time.
            If value = DataRowState.Unchanged And Not Me.Database.IsReadOnly Then
                OriginalState = Me.UpdateSentence()
            End If
            Me.LastKnownState = value
        End Set
    End Property

    Public ReadOnly Property IsAddedState As Boolean
        Get
            ' Uses the computed State, so an entity without a Database is Detached here even if it
            ' was never saved.
            Return Me.State = DataRowState.Added
        End Get
    End Property

    Public ReadOnly Property IsAdded As Boolean
        Get
            ' Uses the raw stored state, so this stays true for unsaved entities whether or not a
            ' Database is attached.
            Return LastKnownState = DataRowState.Added
        End Get
    End Property

    Public ReadOnly Property EntityType As EntityType = CType(Me.GetType(), EntityType)
    Private OriginalDataRow As DataRow

#End Region

#Region " Load and Process Changes "

    ''' <summary>
    ''' Relations are filled first. Each foreign key whose columns are all non-null becomes a
    ''' filter, and the related entity is fetched through the Database.
    ''' </summary>
    Friend Sub LoadData(ByVal row As DataRow)
        For Each relation In Me.EntityType.Relations
            Dim et = relation.PropertyEntityType
            If Not et.HasNulls(row, relation.ForeignKeyColumns) Then
                Dim filter = et.DbFilter(row, relation.ForeignKeyColumns)
                Dim entity = et.GetEntity(filter, Me.Database)
                relation.SetValue(Me, entity)
            End If
        Next

        For Each it In Me.EntityType.NonEntityProperties
            Dim col = row.GetColumn(DB.ColumnNameOf(it))
            ' A column that is missing or DBNull leaves the property at its declared default.
            Dim objValue As Object = it.DefaultValue
            If col IsNot Nothing AndAlso Not row.IsNull(col) Then
                objValue = row(col)
                ' Values of non-standard types are stored as strings and are deserialized back
                ' into objects here.
                If Not it.PropertyType.IsNormalDatabaseType AndAlso TypeOf objValue Is String Then
                    objValue = CStr(objValue).SydadexDeserialize()
                End If
            End If
            it.Set(Me, objValue)
        Next
        OriginalDataRow = row
        ' Set last so the UpdateSentence snapshot includes every loaded value.
        Me.State = DataRowState.Unchanged
    End Sub

    Public Sub AcceptChanges()
        Dim originalValue = Me.State

        ' Throws when there is no Database or the database is read-only, so nothing is written in
        ' either case.
        If originalValue = DataRowState.Detached Then Throw New NotImplementedException(Literals.EntityNotAssociatedWithDatabase)
        If Me.Database.IsReadOnly Then Throw New NotImplementedException("IsReadOnly")

        If originalValue = DataRowState.Deleted Then
            ' Dependent rows that are loaded in memory are saved before this row is deleted.
            LoadedChildren.ToList().ForEach(Sub(entity) entity.AcceptChanges())
            SaveRowChanges()
        Else
            For Each it In ForeignEntities().ToList()
                ' Referenced entities that have never been inserted are saved first, so their
                ' keys, including any retrieved identity, exist before this row's statement uses
                ' them.
                If it.State = DataRowState.Added Then
                    it.AcceptChanges()
                End If
            Next
            SaveRowChanges()
        End If

    End Sub

    Private Sub SaveRowChanges()
        Dim getIdentity As Boolean = False
        Dim sentence As String = Nothing
        ' Only Modified, Added and Deleted produce a statement. Unchanged entities execute
        ' nothing.
        If State = DataRowState.Modified Then
            sentence = Me.UpdateSentence()

        ElseIf State = DataRowState.Added Then
            sentence = Me.InsertSentence()
            getIdentity =
                    (EntityType.AutoIncrementProperty IsNot Nothing)

        ElseIf State = DataRowState.Deleted Then
            sentence = Me.DeleteSentence

        End If

        If sentence IsNot Nothing Then

            If getIdentity Then
                ' The generated identity is written into the auto-increment property before the
                ' primary-key filter below is built from it.
                Dim id As Long = Me.Database.ExecuteNonQueryAndRetriveIdentity(sentence, Nothing)
                EntityType.AutoIncrementProperty.Set(Me, id)
            Else
                Me.Database.ExecuteNonQuery(sentence)
            End If

            If Me.State = DataRowState.Deleted Then
                Me.Database.RemoveEntity(Me)
            ElseIf Me.State = DataRowState.Added Then
                ' A newly inserted entity is registered under its primary-key filter, then marked
                ' Unchanged, which takes a new snapshot.
                Dim filter As String = Me.EntityType.DbFilter(Me.PrimaryKeyValues())
                Me.Database.AddEntityToDictionary(filter, Me)
                State = DataRowState.Unchanged
            Else
                State = DataRowState.Unchanged
            End If
        End If
    End Sub

    Public Overridable ReadOnly Property EntityDescription As String
        Get
            ' Returns Nothing when the type has no description property.
            Return EntityType.DescriptionProperty?.GetValue(Me)
        End Get
    End Property

    ''' <summary>
    ''' Reloads the stored row and overwrites all in-memory values. It requires exactly one matching
    ''' record and throws SydadexException for zero or several.
    ''' </summary>
    Public Sub DiscardChanges()
        Dim s As String = Me.SelectSentence()
        Dim t = Me.Database.ExecuteQuery(s)
        Dim tabName As String = DB.TableNameOf(Me.GetType())
        If t.Rows.Count > 1 Then Throw New SydadexException(String.Format(Literals.ThereAreSeveralRecordsOfParameter, tabName))
        If t.Rows.Count = 0 Then Throw New SydadexException(String.Format(Literals.TheSearchedRecordDoesNotExistsParameter, tabName))

        Dim r As DataRow = t.Rows(0)
        Me.LoadData(r)

    End Sub

    Public Sub Delete()
        Dim originalValue = Me.State
        ' The entity is marked Deleted before recursing, and every child reached through each
        ' child relation, stored or unsaved, is deleted as well.
        Me.State = DataRowState.Deleted
        For Each relation In Me.ChildRelations
            For Each it In Me.Children(relation)
                it.Delete()
            Next
        Next
        ' An entity that was never inserted is only dropped from the in-memory set, since no
        ' stored row exists.
        If originalValue = DataRowState.Added Then
            Me.Database.RemoveEntity(Me)
        End If
    End Sub

#End Region

#Region " Children "

    ''' ---------------------------------------------------------------------------------------------------
    ''' <summary> Devuelve las relaciones de las entidades que dependen de la actual. </summary>
    ''' ---------------------------------------------------------------------------------------------------
    Public ReadOnly Property ChildRelations As IEnumerable(Of Relation)
        Get
            Return Me.EntityType.ChildRelations
        End Get
    End Property

    Friend Function ChildRelation(Of T)() As Relation
        Return ChildRelationOf(GetType(T))
    End Function

    Friend Function ChildRelationOf(ByVal entityType As Type) As Relation

        ' The type is normalised through EntityTypeOf, and the first child relation declared by it
        ' is chosen. Throws when none matches.
        Dim et As Type = entityType.EntityTypeOf
        Dim relation As Relation = Me.ChildRelations.Where(Function(p) p.DeclaringType Is et).FirstOrDefault
        If relation Is Nothing Then Throw New SydadexException(Literals.JoinBetweenTablesNotFound)
        Return relation
    End Function

    Public Function Children(Of T As IEntity)() As IEnumerable(Of T)
        Dim relation = Me.ChildRelation(Of T)()
        Return Me.Children(relation).Cast(Of T)()
    End Function


    ''' ---------------------------------------------------------------------------------------------------
    ''' <summary> Crea una nueva entidad dependiente(Hija) de la actual. </summary>
    ''' ---------------------------------------------------------------------------------------------------
    Public Function CreateChildEntity(Of T As Entity)() As T
        Return DirectCast(CreateChildEntityOf(GetType(T)), T)
    End Function

    Public Function CreateChildEntityOf(ByVal entityType As Type) As Entity
        Return DirectCast(Me.Database.CreateEntityOf(entityType, Me), Entity)
    End Function


    ''' ---------------------------------------------------------------------------------------------------
    ''' <summary> Devuelve las entidades cargadas que dependen de la actual. </summary>
    ''' ---------------------------------------------------------------------------------------------------
    Public Function LoadedChildren() As IEnumerable(Of Entity)
        ' Scans every entity in the database's in-memory set and keeps those that reference this
        ' one through an entity-typed property.
        Return Me.Database.Entities.Where(Function(entity) entity.ForeignEntities.Contains(Me))
    End Function

#End Region

#Region " Generic properties and helper Funcs. "

    Private _Properties As IEnumerable(Of EntityProperty)
    Public Function Properties() As IEnumerable(Of EntityProperty)
        ' The LINQ Select is deferred, so only the query is cached. Each enumeration builds new
        ' EntityProperty wrappers bound to this instance.
        If _Properties Is Nothing Then
            _Properties = Me.EntityType.Properties.Select(Function(p) New EntityProperty(p, Me))
        End If
        Return _Properties
    End Function

    Public ReadOnly Property TableName() As String
        Get
            Return DB.TableNameOf(Me.GetType())
        End Get
    End Property

    Public ReadOnly Property ParentRelation As EntityProperty
        Get
            ' The first property marked with ParentAttribute is used, or Nothing if there is none.
            Return Me.Properties.Where(Function(p) p.IsParent).FirstOrDefault
        End Get
    End Property

    Friend ReadOnly Property Parent As Entity
        Get
            Return Me.ParentRelation?.Value
        End Get
    End Property

    Public ReadOnly Property SibilingsFilter As String
        Get
            ' Requires a parent relation and a parent value.
            Return Me.ParentRelation.PropertyInfo.ForeignKeyFilter(Me.Parent)
        End Get
    End Property

    ''' <summary>
    ''' The next sibling code is found from the database first. It takes the highest numeric code
    ''' among rows with the same parent, ignoring non-numeric codes and using 0 when there are none.
    ''' In-memory siblings of the same type and parent, including unsaved ones, are then checked as
    ''' well. The result is that maximum plus one, padded to four digits. For example, a stored
    ''' maximum of 12 and an unsaved sibling "0015" give "0016".
    ''' </summary>
    Public ReadOnly Property NextCode As String
        Get
            Dim database = Me.Parent.Database
            Dim codeProperty As PropertyInfo = Me.EntityType.CodeProperty
            Dim maxCodeQuery = $"select zeroifnull(max(if(isnumeric({codeProperty.Name})=1,cast({codeProperty.Name} as integer)))) from {TableName} where {SibilingsFilter}"
            Dim maxCode As Integer = database.ExecuteQuery(maxCodeQuery).FirstCellOrDefault()

            For Each Sibiling In database.Entities
                If Sibiling.GetType() Is Me.GetType() AndAlso Sibiling.Parent Is Me.Parent Then
                    Dim sibilingCode As Integer = codeProperty.GetValue(Sibiling).ToString().TryToInt()
                    If sibilingCode > maxCode Then maxCode = sibilingCode
                End If
            Next
            Return (maxCode + 1).ToString("0000")
        End Get
    End Property

    Public ReadOnly Property DatabaseType As DatabaseType
        Get
            ' Yields Nothing when no Database is attached.
            Return CType(Me.Database?.GetType(), DatabaseType)
        End Get
    End Property

#End Region

#Region " Utils "

#Region " Lazy Loading "

    ''' ---------------------------------------------------------------------------------------------------
    ''' <summary> Lazy Loading de entidades de la base de datos. </summary>
    ''' <param name="prop">   The property. </param>
    ''' <param name="filter"> (Optional) the filter. </param>
    ''' ---------------------------------------------------------------------------------------------------
    ''' <returns>
    ''' An enumerator that allows for each to be used to process dbChildren in this collection.
    ''' </returns>
    ''' ---------------------------------------------------------------------------------------------------
    Protected Friend Iterator Function DbChildren(ByVal prop As Relation, Optional ByVal filter As String = Nothing) As IEnumerable(Of Entity)
        ' The filter combines this entity's key values for the relation with the optional extra
        ' filter, and the query runs against the relation's concrete type.
        Dim foreignKeyFilter As String = prop.ForeignKeyFilter(Me, filter)
        Dim t As Type = ConcreteType(prop.DeclaringType)
        For Each entity In Me.Database.GetEntitiesOf(t, foreignKeyFilter)
            Yield entity
        Next
    End Function

    ''' ---------------------------------------------------------------------------------------------------
    ''' <summary> Enumerates Children of the specified property.
    ''' </summary>
    ''' <param name="prop"> The property. </param>
    ''' ---------------------------------------------------------------------------------------------------
    ''' <returns>
    ''' An enumerator that allows foreach to be used to process children in this collection.
    ''' </returns>
    ''' ---------------------------------------------------------------------------------------------------
    Private Iterator Function Children(ByVal prop As Relation) As IEnumerable(Of Entity)
        ' Stored children come first. Added entities are then appended because they are not in the
        ' database yet. The ToList snapshot keeps the yields stable if the set changes during
        ' iteration.
        For Each EntityFromDb In Me.DbChildren(prop)
            Yield EntityFromDb
        Next
        Dim t As Type = ConcreteType(prop.DeclaringType)
        Dim Loadedentities = Me.Database.Entities.Where(Function(entity) entity.GetType() Is t And entity.IsAdded).ToList()
        For Each it In Loadedentities
            If it.ForeignEntities.Contains(Me) Then
                Yield it
            End If
        Next

    End Function

    Public Iterator Function ForeignEntities() As IEnumerable(Of Entity)
        ' Yields the non-null values of entity-typed properties in declaration order, skipping
        ' relations that are not set.
        For Each pi In Me.EntityType.Properties
            If pi.IsEntityType AndAlso pi.IsNotNull(Me) Then
                Yield pi.Get(Me)
            End If
        Next
    End Function

#End Region

#End Region

End Class
