' Holds plain data types that implement the Sydadex interfaces: table and column metadata, font
' formatting, a collection of linked queries, and page setup. Most members are auto-properties
' with no logic. CommonTable works out a fallback alias from its qualified name. LinkedQueries
' keeps its Catalog and ParameterDependent in sync with its predicates and with every descendant
' query. Assigning Items re-attaches each descendant to the collection and gives it the current
' catalog and parameters, so values set earlier carry over to queries added later.
Imports Sydadex.Sql

Public Class CommonTable
	Implements ICommonTable

	Private _TableAlias As String

	''' <summary>
	''' Starts as an empty array so callers can enumerate it without a null check; Indexes and
	''' OrderColumns have no initializer and start as Nothing.
	''' </summary>
	Public Property ForeignKeys As IEnumerable(Of IForeignKey) = {} Implements ICommonTable.ForeignKeys
	Public Property Indexes As IEnumerable(Of TableIndex) Implements ICommonTable.Indexes
	Property TableAlias As String Implements ICommonTable.TableAlias
		Get
			' The fallback applies only when no alias was stored and TableName is set; it returns
			' the last segment that DividePorPuntosConsiderandoCorchetes yields, e.g. a TableName
			' of dbo.Orders gives Orders.
			If _TableAlias.IsNullOrEmpty And Me.TableName IsNot Nothing Then
				Return Me.TableName.DividePorPuntosConsiderandoCorchetes.Last
			Else
				Return _TableAlias
			End If
		End Get
		Set(value As String)
			_TableAlias = value
		End Set
	End Property

	Public Property TableName As String Implements ICommonTable.TableName

	Public Property Subquery As ISydadexConsulta Implements ICommonTable.Subquery

	Public Property PkColumns As IEnumerable(Of String) = {} Implements ICommonTable.PkColumns

	Public Property IsTimeTable As Boolean Implements ICommonTable.IsTimeTable

	Public Property YearColumn As String Implements ICommonTable.YearColumn

	Public Property QuarterColumn As String Implements ICommonTable.QuarterColumn

	Public Property MonthColumn As String Implements ICommonTable.MonthColumn

	Public Property OrderColumns As IEnumerable(Of String) Implements ICommonTable.OrderColumns

	Public Property DetailTableAlias As String Implements ICommonTable.DetailTableAlias

	Public Property AdditionalTables As IEnumerable(Of String) = {} Implements ICommonTable.AdditionalTables

	Public Property RowsCount As Integer Implements ICommonTable.RowsCount

	Public Property WhereClause As IExpression Implements ICommonTable.WhereClause


       Public Sub New()
       End Sub

	Public Sub New(schema As String, table As String)
		' Builds the qualified name schema.table, passing each part through EncorchetaSiToca
		' before joining them with a dot.
		Me.TableName = $"{schema.EncorchetaSiToca}.{table.EncorchetaSiToca}"
	End Sub

	Public Overridable Property TableColumns As IEnumerable(Of Sql.ITableColumn) Implements ICommonTable.TableColumns

	Public Overridable Property Catalog As ICatalog Implements ICommonTable.Catalog

	Public Property Diagram As IDiagram Implements ICommonTable.Diagram

	Public Property Materialize As Boolean Implements ICommonTable.Materialize

	Public Property IsView As Boolean Implements ICommonTable.IsView

	Public Property SydadexSqlView As ISydadexConsulta Implements ICommonTable.SydadexSqlView

	Public ReadOnly Property HasAlias As Boolean
		Get
			' TableAlias falls back to the last name segment when unset, so HasAlias is True only
			' when a stored alias differs from the name ToIdentifier reports.
			Dim literalNameOfTable = Me.TableName.ToIdentifier.Name
			Return Me.TableAlias IsNot Nothing AndAlso Me.TableAlias <> literalNameOfTable
		End Get
	End Property

	Public Property SecurityJoin As Sql.IJoin Implements ICommonTable.SecurityJoin
End Class

<SerializationPriority(SerializationPriorities.High)>
Public Class CommonTableColumn
	Implements ICommonTableColumn

	Public Property DataType As String Implements ICommonTableColumn.DataType

	Public Property Table As Sql.ITable Implements ICommonTableColumn.Table

	Public Property Name As String Implements ICommonTableColumn.Name

	Public Property Guid As String Implements ICommonTableColumn.Guid

	Public Property IsPk As Boolean Implements ICommonTableColumn.IsPk

	''' <summary>
	''' IsNullable and IsIdentity implement ITableColumn members directly, not ICommonTableColumn
	''' ones.
	''' </summary>
	Public Property IsNullable As Boolean Implements ITableColumn.IsNullable

       Public Property IsIdentity As Boolean Implements ITableColumn.IsIdentity

   End Class


   Public Class FontProperties
	Implements IFontProperties

	Public Const NormalTickness As Double = 1.25
	Public Const ThickTickness As Double = 3

	''' <summary>
	''' Shared array instance, so every reader gets the same object.
	''' </summary>
	Public Shared ReadOnly LongDashDashes As IEnumerable(Of Double) = {10, 10}

	Public Property AllCapitals As Boolean Implements IFontProperties.AllCapitals
	Public Property ForegroundColor As NamedColor Implements IFontProperties.ForegroundColor
	Public Property FontSize As Double? Implements IFontProperties.FontSize
	Public Property Subscript As Boolean Implements IFontProperties.Subscript
	Public Property Superscript As Boolean Implements IFontProperties.Superscript
	Public Property IsBold As Boolean Implements IFontProperties.IsBold
	Public Property IsItalic As Boolean Implements IFontProperties.IsItalic
	Public Property FontName As String Implements IFontProperties.FontName
	Public Property UnderlineType As UnderlineTypes =
		UnderlineTypes.None Implements IFontProperties.UnderlineType
	Public Property UnderlineColor As NamedColor Implements IFontProperties.UnderlineColor
	Public Property StrikeoutType As StrikeoutTypes =
		StrikeoutTypes.None Implements IFontProperties.StrikeoutType

	''' <summary>
	''' A font is empty when no property is set 
	''' </summary>
	Public Function IsEmpty() As Boolean
		' Compares all eleven properties with their defaults; a FontName of "" counts as unset,
		' the same as Nothing.
		Return Not AllCapitals AndAlso
				Not IsBold AndAlso Not IsItalic AndAlso Me.ForegroundColor Is Nothing AndAlso _
				FontName.IsNullOrEmpty AndAlso Not FontSize.HasValue AndAlso
				Me.UnderlineType = UnderlineTypes.None AndAlso Me.UnderlineColor Is Nothing AndAlso
				Me.StrikeoutType = StrikeoutTypes.None AndAlso
				Not Me.Subscript AndAlso Not Me.Superscript
	End Function
End Class

Public Class LinkedQueries
	Implements ILinkedQueries

	Private _Catalog As ICommonCatalog
	Private _ParameterDependent As IParameterDependent
	''' <summary>
	''' Backing fields let the setters below pass new values on to dependents.
	''' </summary>
	Private _Items As IEnumerable(Of ILinkedQuery)

	''' <summary>
	''' Implements two interface members with one field. The setter pushes the catalog to each
	''' predicate and each descendant query. Predicates are cast to PredicateBase, so any other
	''' IQueryPredicateBase implementation makes the cast throw.
	''' </summary>
	Public Property Catalog As ICommonCatalog Implements ILinkedQueries.Catalog, PredicateBase.IInyectarCatalgo.Catalog
		Get
			Return _Catalog
		End Get
		Set(value As ICommonCatalog)
			_Catalog = value
			If Not Predicates.IsNullOrEmpty Then
				Predicates.ForEach(Sub(p As PredicateBase) p.Catalog = value)
			End If
			' Descendants get the catalog through the Query type; the Items setter and NewQuery do
			' the same.
			Me.AllDescendants.ForEach(Sub(query) DirectCast(query, Query).Catalog = value)
		End Set
	End Property

	Public Property ParameterDependent As IParameterDependent Implements ILinkedQueries.ParameterDependent, PredicateBase.IInyectarPrametros.ParameterDependent
		Get
			Return _ParameterDependent
		End Get
		Set(value As IParameterDependent)
			_ParameterDependent = value
			If Not Predicates.IsNullOrEmpty Then
				' Same pattern as the Catalog setter, but descendants are cast to LinkedQuery
				' here.
				Predicates.ForEach(Sub(p As PredicateBase) p.ParameterDependent = value)
			End If
			Me.AllDescendants.ForEach(
				Sub(query) DirectCast(query, LinkedQuery).ParameterDependent = value)
		End Set
       End Property


       Public Property Predicates As IEnumerable(Of IQueryPredicateBase) Implements ILinkedQueries.Predicates

	Public Property Items As IEnumerable(Of ILinkedQuery) Implements ILinkedQueries.Items
		Get
			Return Me._Items
		End Get
		Set(value As IEnumerable(Of ILinkedQuery))
			Me._Items = value
			' EmptyIfNull lets Items be set to Nothing. Top-level queries get their Parent
			' cleared, which marks them as roots before the descendant pass.
			value.EmptyIfNull.ForEach(
				Sub(query)
                       DirectCast(query, LinkedQuery).Parent = Nothing
				End Sub)
			' The loop variable is typed LinkedQuery, so any descendant of another type throws
			' here. Each one gets the current catalog and parameters plus a back-reference to this
			' collection.
			For Each query As LinkedQuery In Me.AllDescendants
                   DirectCast(query, Query).Catalog = Me.Catalog
				query.ParameterDependent = Me.ParameterDependent
				query.LinkedQueries = Me
			Next
		End Set
	End Property

	Public Sub New()

	End Sub

	''' <summary>
	''' Returns a query that already has this collection's catalog, parameters and next free name.
	''' It is not added to Items and its LinkedQueries is not set, so the caller must attach it.
	''' </summary>
	Public Function NewQuery() As LinkedQuery
		Dim newLinkedQuery As New LinkedQuery
		DirectCast(newLinkedQuery, Query).Catalog = Me.Catalog
		newLinkedQuery.ParameterDependent = Me.ParameterDependent
		newLinkedQuery.Name = NextQueryName()
		Return newLinkedQuery
	End Function

       ''' <summary>
       ''' Friend overload that passes the catalog and SQL text to the LinkedQuery constructor, then
       ''' sets parameters and name the same way as the parameterless overload.
       ''' </summary>
       Friend Function NewQuery(sql As String) As LinkedQuery
           Return New LinkedQuery(Me.Catalog, sql) With {
                 .ParameterDependent = Me.ParameterDependent,
                 .Name = NextQueryName()
             }
       End Function

       Private Function NextQueryName() As String
		' The default is the capitalized query literal followed by 1. In the pattern, the doubled
		' braces escape interpolation, leaving a literal {0} placeholder for NextAvaliableName to
		' fill. Names are checked against all descendants, not only the top-level Items.
		Dim defaultQueryName As String = $"{Language.Literals.Query.ToCapital}1"
		Return Me.AllDescendants _
				  .NextAvaliableName(Function(lq) lq.Name, defaultQueryName,
									 $"{Language.Literals.Query.ToCapital}{{0}}")
	End Function

End Class

Public Class PageConfiguration
	Implements IPageConfiguration

	''' <summary>
	''' Plain settings holder; PaperKind is free text and the margins are whole numbers with no unit
	''' enforced here.
	''' </summary>
	Public Property PaperKind As String Implements IPageConfiguration.PaperKind

       Public Property IsLandscape As Boolean Implements IPageConfiguration.IsLandscape

       Public Property MarginLeft As Integer Implements IPageConfiguration.MarginLeft

       Public Property MarginRight As Integer Implements IPageConfiguration.MarginRight

       Public Property MarginTop As Integer Implements IPageConfiguration.MarginTop

       Public Property MarginBottom As Integer Implements IPageConfiguration.MarginBottom

   End Class
