' Describes a Database subclass by the entity types whose TableName attribute points at it, and
' caches one description per type through the widening conversion from Type. The constructor
' rejects types not inheriting Database, and DeployHash fingerprints the generated create-or-alter
' scripts.
Imports System.Collections.Concurrent
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Class DatabaseType
	Private Shared ReadOnly Dic As New ConcurrentDictionary(Of Type, DatabaseType)
       Private ReadOnly dbType As Type

       Public ReadOnly Property EntitiesTypes As IEnumerable(Of Type)
       Public ReadOnly Property Relations As IEnumerable(Of Relation)

       Public Sub New(type As Type)
           dbType = type
           If Not dbType.Inherits(Of Database) Then Throw New NotExpectedException(Language.Literals.ThisTypeNotInheritDatabase)
		
		' Sorting by name fixes the script order, so DeployHash changes only when a script does;
		' types without a concrete type are dropped.
		EntitiesTypes = TypesWithAttribute(GetType(TableNameAttribute)).Where(
											Function(entityType) entityType.GetAttribute(Of TableNameAttribute)().
											DatabaseType Is dbType).
										OrderBy(Function(entityType) entityType.Name).
										Select(Function(entityType)ConcreteType(entityType)).
										SkipNulls.
										ToList
           ' Left without ToList, so the relation query runs again on each enumeration.
           Relations = EntitiesTypes.SelectMany(Function(e) DB.EntityTypeOf(e).GetAllProperties).
               Select(Function(p) CType(p, Relation)).
               Where(Function(p) p.PropertyType.IsEntityType)
       End Sub

	Public Shared Widening Operator CType(t As Type) As DatabaseType
           Return Dic.GetOrAdd(t, Function() new DatabaseType(t))
       End Operator

       Public ReadOnly Property DeployHash As String
           Get
               Return _
                   EntitiesTypes.Select(Function(entityType) DB.CreateOrAlterTableOf(entityType)).JoinSpacedLines.MD5
           End Get
       End Property

    End Class
