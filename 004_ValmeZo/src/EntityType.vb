' Holds reflection and database metadata for one entity type, built once per Type and cached. A
' Type converts implicitly to EntityType through GetOrAdd on a shared concurrent dictionary, so
' repeated conversions return the same instance. The constructor reads the entity's interface type
' for properties, the description and numeration properties, and the database type's relations,
' primary key columns and autoincrement property. The filter helpers then turn primary key values
' from a DataRow into filter strings used to find entities in a Database.
Imports System.Reflection
Imports Sydadex.Sql

Public Class EntityType

    Private Shared ReadOnly Dic As New Concurrent.ConcurrentDictionary(Of Type, EntityType)

    Public Sub New(type As Type)
        ' The relation lookups below read DatabaseType, so the interface type must carry a
        ' TableNameAttribute.
        DatabaseType = DB.EntityTypeOf(type).GetAttribute(Of TableNameAttribute)?.DatabaseType

        eType = type
        InterfaceType = DB.EntityTypeOf(type)

        Properties = InterfaceType.GetProperties.ToList

        DescriptionProperty = InterfaceType.GetPropertyWithAttribute(Of DescriptionEntityAttribute)
        ' SingleOrDefault gives Nothing when no property is marked for numeration and throws when
        ' more than one is.
        CodeProperty = Properties.Where(Function(p) p.HasAttribute(Of NumerationAttribute)).SingleOrDefault
        NonEntityProperties = Properties.Where(Function(p) Not p.PropertyType.IsEntityType).ToList

        ' Relations are the outgoing links declared on this concrete type, and ChildRelations are
        ' the links from other types whose property type is this type.
        Relations = DatabaseType.Relations.Where(Function(r) r.DeclaringType.ConcreteType Is type).ToList
        ChildRelations = DatabaseType.Relations.Where(Function(p) p.PropertyType Is type).ToList

        PrimaryKeyColumns = DB.PrimaryKeyColumnsOf(type).ToList

        AutoIncrementProperty = DB.AutoincrementPropertyOf(type)
    End Sub

    Private ReadOnly eType As Type
    Private ReadOnly InterfaceType As Type

    Public ReadOnly Properties As IEnumerable(Of PropertyInfo)
    Public ReadOnly DescriptionProperty As PropertyInfo
    Public ReadOnly CodeProperty As PropertyInfo

    Public ReadOnly Relations As IEnumerable(Of Relation)
    Public ReadOnly ChildRelations As IEnumerable(Of Relation)

    Public ReadOnly NonEntityProperties As IEnumerable(Of PropertyInfo)
    Public ReadOnly PrimaryKeyColumns As IEnumerable(Of String)
    Public ReadOnly AutoIncrementProperty As PropertyInfo

    Public ReadOnly DatabaseType As DatabaseType

    Public Shared Widening Operator CType(t As Type) As EntityType
        ' Under contention GetOrAdd may run the factory more than once, but only one EntityType is
        ' stored and returned.
        Return Dic.GetOrAdd(t, Function() New EntityType(t))
    End Operator

    Public Function PrimaryKeyValues(row As DataRow) As IEnumerable(Of Object)
        ' Values come back in PrimaryKeyColumns order, which DbFilter relies on to pair them with
        ' the column names.
        Return (From pk In PrimaryKeyColumns Select row.GetValue(pk)).ToList
    End Function

    Public Function GetEntity(keyFilter As String, database As Database) As Entity
        ' The database's entity cache is keyed by filter string, so a previously loaded entity is
        ' reused before any query runs.
        If database.DicEntities.ContainsKey(keyFilter) Then
            Return database.DicEntities.Item(keyFilter)
        End If

        ' The query must match at most one entity: no match gives Nothing and several matches
        ' throw.
        Return database.GetEntitiesOf(Me.eType, keyFilter).SingleOrDefault
    End Function

    Public Function DbFilter(row As DataRow, primaryKeyColumnNames As IEnumerable(Of String)) As String
        Dim primaryValues = row.GetValues(primaryKeyColumnNames)
        Return DbFilter(primaryValues)
    End Function

    Public Function HasNulls(row As DataRow, primaryKeyColumnNames As IEnumerable(Of String)) As Boolean
        For Each value In row.GetValues(primaryKeyColumnNames)
            ' Both Nothing and DBNull count as null. An empty column list gives False.
            If value Is Nothing Or value Is DBNull.Value Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Function DbFilter(primaryKeyValues As IEnumerable(Of Object)) As String
        ' Columns and values are paired by position, so both sequences must have the same order
        ' and length.
        Return PrimaryKeyColumns.JoinAND(primaryKeyValues)
    End Function

End Class
