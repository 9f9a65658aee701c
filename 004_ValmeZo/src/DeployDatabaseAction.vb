' Deploys a whole database as a tree of child actions. CreateActions yields one DeployEntityAction
' for each enumeration type and then one for each entity type, in dependency order. Invoke runs
' the sub-actions first and only then calls the database type's static initialization method, if
' it has one.
Imports Sydadex.Sql

Public Class DeployDatabaseAction
	Inherits EngineAction
	ReadOnly Database As Database
	Public Sub New(db As Database)
		Database=db
	End Sub

	Public Overrides Sub Invoke(engine As EngineContext)
		' Sub-actions run before the initialization method, so that method is called only after
		' they have finished.
		Execute(Me.SubActions, engine)
		Dim init=Database.GetType.InitializationMethod
		If init IsNot Nothing Then init.InvokeStatic(Database)
	End Sub


	Public ReadOnly Property EnumerationTypes As IEnumerable(Of Type)
		Get
			' ToList fixes the set of properties before filtering. The result is each enum entity
			' property type once, sorted by name.
			Return Me.OrderedTypes _
			.SelectMany(Function(t) DB.EntityTypeOf(t).GetProperties).ToList _
			.Where(Function(prop) prop.PropertyType.IsEnumEntityType) _
			.Select(Function(prop) prop.PropertyType) _
			.OrderBy(Function(PropertyType) PropertyType.Name) _
			.Distinct
		End Get
	End Property

	Protected Overrides Iterator Function CreateActions As IEnumerable(Of EngineAction)
		' Enumeration tables are yielded before all entity tables.
		For Each type In Me.EnumerationTypes
			Yield New DeployEntityAction(Database, Type)
		Next
		For Each type in Me.OrderedTypes
			Yield New DeployEntityAction(Database, Type)
		Next
	End Function

	Public ReadOnly Iterator Property OrderedTypes As IEnumerable(Of Type)
		Get
			Dim list = CType(Database.GetType(), DatabaseType).EntitiesTypes.ToList
			While list.Count <> 0
				' Picks the alphabetically first remaining type with no property whose type is
				' still in the list. For example, if A has a B property and B has none, B is
				' yielded first and then A.
				Dim t = list.Where(Function(Type) DB.EntityTypeOf(Type).GetProperties.Where(Function(p) list.Contains(p.PropertyType)).Count = 0).OrderBy(Function(t2) t2.Name).FirstOrDefault
				' Reached when every remaining type references another remaining type, for example
				' two types that refer to each other.
				If t Is Nothing Then Throw New SydadexException(Language.Literals.TablesStructuresNotSupported)
				Yield t
				list.Remove(t)
			End While
		End Get
	End Property


End Class
