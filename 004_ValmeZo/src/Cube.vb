' Models a cube as a tree of items bound to a source catalog and turns it into query text. Setting
' SourceCatalogLocation loads the catalog and pushes it into Predicates. The text-based
' constructors deserialize into this instance and then call Initialize, which re-parses each
' item's expression against that catalog. SydadexSqlSentence builds a SELECT over the non-folder
' items, and AtomicQueries and FullJoinQuery have the catalog parse that text. Save and Delete act
' on the file at CubeLocation, and LoadDataBase runs a database-creation action on Connection.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices
Imports System.Text

Public Class Cube
	Implements ICube

	Public Const CUBES_DATABASE = "SYDADEX CUBES"

	''' <summary>
	''' Identificador del cubo
	''' </summary>
	Public Property Guid As String = Maths.CreateGuid(8) Implements ICube.Guid

	''' <summary>
	''' Datasource on which cube will be sincronized
	''' </summary>
	Public Property Connection As IDataSource Implements ICube.Connection

	Public Property CubeItems As New List(Of ICubeItem) Implements ICube.CubeItems

	Public WithEvents Predicates As New MultiPredicate

	Private Property ICube_Predicates As ISydadexConsulta Implements ICube.Predicates
		Get
			Return Nothing
		End Get
		Set(value As ISydadexConsulta)
			' The incoming query is wrapped in a new MultiPredicate that takes the current
			' SourceCatalog, so it resolves against the same catalog as the cube.
			Predicates = New MultiPredicate(value) With {.Catalog = SourceCatalog}
		End Set
	End Property

	Private Property CubePredicates As IEnumerable(Of IQueryPredicateBase) Implements ICube.CubePredicates
		Get
			Return Predicates.SubPredicates
		End Get
		Set(value As IEnumerable(Of IQueryPredicateBase))
			Predicates = New MultiPredicate(value) With {.Catalog = SourceCatalog}
		End Set
	End Property

	Public Property SourceCatalogLocation As FileLocation Implements ICube.SourceCatalogLocation
		Get
			Return _SourceCatalogLocation
		End Get
		Set(value As FileLocation)
			' The location is stored first; a Nothing location also clears SourceCatalog instead
			' of leaving a catalog loaded from an earlier location.
			_SourceCatalogLocation = value
			If value Is Nothing Then
				SourceCatalog = Nothing
			Else
				SourceCatalog = _SourceCatalogLocation.SydadexDeserialize(Of ICommonCatalog)()
			End If

			' Keeps Predicates bound to whichever catalog was just loaded or cleared.
			Predicates.Catalog = SourceCatalog
		End Set
	End Property
	Private _SourceCatalogLocation As FileLocation

	Public Property SourceCatalog As ICommonCatalog

	''' <summary>
	''' Get the schema of the dataBase for the cube
	''' </summary>
	''' <returns>string schema for this cube in dataCube</returns>
	Public ReadOnly Property DataBaseSchema As String
		Get
			If SourceCatalog IsNot Nothing Then
				' For example, catalog "Sales" with Guid "ab12cd34" gives "Sales_ab12cd34", passed
				' through EncorchetaSiToca.
				Return $"{SourceCatalog.Name}_{Guid}".EncorchetaSiToca
			Else
				Return Nothing
			End If
		End Get

	End Property

	Public ReadOnly Property Name As String
		Get
			Dim l = CubeLocation
			' A cube with no CubeLocation has no name; otherwise a location like ".../Sales.cube"
			' yields "Sales".
			If l Is Nothing Then
				Return Nothing
			Else
				Return l.FileNameWithoutExtension
			End If
		End Get
	End Property

	Public Property CubeLocation As FileLocation

	Public Sub New()

	End Sub

	Public Sub New(cube As String, baseDirectory As IO.DirectoryInfo)
		cube.SydadexDeserializeInto(Me, baseDirectory.ToGenericPathString)
		' Initialize must run after deserialization so that item expressions bind to the catalog
		' that was just loaded.
		Me.Initialize()
	End Sub

	Public Sub New(cubeLocation As FileLocation)
		Me.New(cubeLocation.ReadAllText, cubeLocation.File?.Directory)
		' Set after the text is deserialized, so it replaces any location the text itself held.
		Me.CubeLocation = cubeLocation
	End Sub

	Public Function AllItems() As IEnumerable(Of CubeItem)
		' Each ICubeItem is cast to CubeItem; because CubeItem.AllItems yields itself before its
		' subitems, folder F with children A and B gives F, A, B.
		Return CubeItems.SelectMany(Function(i As CubeItem) i.AllItems())
	End Function

	Public Sub Initialize()
		Predicates.Catalog = SourceCatalog

		For Each item In AllItems()
			If item.Expression IsNot Nothing Then
				' Rebuilds each expression from its own SQL text against the catalog; items
				' without an expression are skipped.
				item.Expression = item.Expression.SydadexSql.ToExpression(SourceCatalog)
			End If
		Next
	End Sub

	Public ReadOnly Property SydadexSqlSentence As String
		Get
			If SourceCatalog Is Nothing Then
				Throw New SydadexException(Language.Literals.SourceCatalogOfCubeNotSet)
			Else
				Dim s As New StringBuilder
				s.AppendLine("SELECT")
				' Folders are left out; a measure "SUM(x)" named "Total" becomes a tab, "SUM(x)",
				' then the name passed through EncorchetaSiToca.
				Dim cSelect = AllItems().Where(Function(i) Not i.IsFolder()).Select(Function(i) $"{vbTab}{i.Expression.SydadexSql} {i.Name.EncorchetaSiToca()}")
				s.AppendLine(String.Join("," & vbCrLf, cSelect))
				s.AppendLine($"FROM DATABASE {SourceCatalog.Name.EncorchetaSiToca()}")
				' The WHERE clause is added only when at least one predicate exists.
				If Predicates.Predicados.Count > 0 Then
					s.AppendLine($"WHERE {Predicates.SydadexSql}")
				End If
				Return s.ToString
			End If
		End Get
	End Property

	Public Function AtomicQueries() As IEnumerable(Of IAtomicQuery)
		Return SourceCatalog.ParseSingleSelect(Me.SydadexSqlSentence).AtomicQueries
	End Function

	Public Function FullJoinQuery() As ISydadexConsulta
		' With no catalog, ?. skips evaluating SydadexSqlSentence, so this returns Nothing instead
		' of throwing.
		Dim transpiled = SourceCatalog?.TranspileSingle(Me.SydadexSqlSentence)
		Return SourceCatalog?.ParseSingleSelect(transpiled)
	End Function

	Public Sub Save()
		If CubeLocation?.File IsNot Nothing Then
			' The folder is created first so that saving to a new directory does not fail.
			CubeLocation.File.Directory.CreateIfNotExists
			CubeLocation.File.WriteText(Me.SydadexSerialize)
		End If
	End Sub

	Public Sub Delete()
		' Checking ExistsNow makes deleting a file that is absent do nothing.
		If CubeLocation?.File IsNot Nothing AndAlso CubeLocation.File.ExistsNow Then
			CubeLocation.File.Delete
		End If
	End Sub

	Public ReadOnly Property IsSydadexServerSource As Boolean
		Get
			' Requires SourceCatalog to be set.
			Return SourceCatalog.UsesServerEndPoints
		End Get
	End Property

	Public Sub LoadDataBase()
		Dim action As New CreateCubeDataBaseAction(Me)
		Dim c As New EngineContext
		' A fresh EngineContext runs the action against the cube's own Connection.
		c.Connection = Me.Connection
		c.Execute(action)
	End Sub

End Class
