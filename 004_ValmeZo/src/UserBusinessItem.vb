' A user-defined business item carrying a formula Definition plus display, geography, hyperlink
' and list-of-values settings, and taking part in a documentation tree. The copy constructor
' builds one from any existing item, deriving its Definition and Name from the source within the
' source's catalog. SetCatalog keeps the item and its Definition pointing at the same catalog.
' Documentation text lives in a plain property, and DocumentationParent places the item under its
' Dashboard's container when a Dashboard is set, otherwise under its Catalog.
#Region "Imports"
Imports Sydadex.Sql
#End Region
<SDL("USER BUSINESS ITEM")>
   Partial Public Class UserBusinessItem
	Implements ICommonBusinessItem

#Region "Constructors"
	Public Sub New()
		' Every instance, new or copied, gets a fresh Guid from Maths.CreateGuid; the copy
		' constructor never reuses the source's Guid.
		guid=maths.CreateGuid(8)
	End Sub

	''' <summary>
	''' Only some settings come from the source: Authorizations, Items, AlternativeGuids,
	''' LovOrderBy, LovOrderMode, GeographyIdFieldLinkToMapAttribute, ConditionalFormatting,
	''' Translations, Documentation, IdColumn, IdParentColumn and ForbiddenTables keep their
	''' defaults.
	''' </summary>
	Public Sub New(item As ICommonBusinessItem)
		Me.guid = Maths.CreateGuid(8)
		' Catalog must be assigned first because the Definition and Name steps below read
		' Me.Catalog; a source whose Catalog is Nothing fails when AllItems is read.
		Me.Catalog = item.Catalog
		' Definition is not taken from the source's own Definition but built by ToExpression from
		' the source's usable name against the catalog.
		Me.Definition = item.UsableName().ToExpression(Me.Catalog)
		Me.Format = item.Format
		Me.GeographyType = item.GeographyType
		Me.IsGeographyDimension = item.IsGeographyDimension
		Me.GeographyLatitudeField = item.GeographyLatitudeField
		Me.GeographyLongitudeField = item.GeographyLongitudeField
		Me.MapAttribute = item.MapAttribute
		Me.MapPath = item.MapPath
		Me.HyperlinkMode = item.HyperlinkMode
		Me.Hyperlink = item.Hyperlink
		' NextAvaliableName runs over the catalog's AllItems, keyed by each item's Name and seeded
		' with the source's Name.
		Me.Name = Me.catalog.AllItems.NextAvaliableName(Function(obj As ICommonBusinessItem) obj.Name, item.Name)
		Me.UrlDocumentation = item.UrlDocumentation
		Me.Description = item.Description
		Me.ObjectNature = item.ObjectNature
		Me.LovEnabled = item.LovEnabled
		Me.LovPredicate = item.LovPredicate
		Me.AggregationFunction = item.AggregationFunction
		Me.DataType = item.DataType
		Me.BackgroundColor = item.BackgroundColor
		Me.FontProperties = item.FontProperties
		Me.CellDoubleClickAction = item.CellDoubleClickAction
	End Sub
#End Region
	Public Property Authorizations As IEnumerable(Of IAuthorization) Implements IAuthorizable.Authorizations
	<NoSerialize> Public Property Catalog As ICatalog Implements ICatalogChild.Catalog
	Public Property Items As IEnumerable(Of IBusinessItem) Implements IContainer(Of IBusinessItem).Items
	Public Property Definition As IExpression Implements IFormula.Definition
	Public Property Format As IFormat Implements IFormatable.Format
	Public Property GeographyType As GeographyType Implements IBusinessItem.GeographyType
	Public Property Guid As String Implements IBusinessItem.Guid
	Public Property AlternativeGuids As List(Of String) Implements IBusinessItem.AlternativeGuids
	Public Property IsGeographyDimension As Boolean Implements IBusinessItem.IsGeographyDimension
	Public Property MapAttribute As String Implements IBusinessItem.MapAttribute
	Public Property MapPath As String Implements IBusinessItem.MapPath
	Public Property Name As String Implements ICommonBusinessItem.Name
	Public Property LovOrderBy As IExpression Implements IBusinessItem.LovOrderBy
	Public Property LovPredicate As IExpression Implements IBusinessItem.LovPredicate
	Public Property LovOrderMode As OrderMode Implements IBusinessItem.LovOrderMode
	Public Property GeographyLatitudeField As IExpression Implements IBusinessItem.GeographyLatitudeField
	Public Property GeographyLongitudeField As IExpression Implements IBusinessItem.GeographyLongitudeField
	Public Property GeographyIdFieldLinkToMapAttribute As IExpression Implements IBusinessItem.GeographyIdFieldLinkToMapAttribute
	Public Property Hyperlink As IExpression Implements IBusinessItem.Hyperlink
	Public Property HyperlinkMode As HyperlinkMode Implements IBusinessItem.HyperlinkMode
	Public Property ConditionalFormatting As String Implements IBusinessItem.ConditionalFormatting
	Public Property BackgroundColor As NamedColor Implements ICommonBusinessItem.BackgroundColor
	Public Property AggregationFunction As AggregationTypes Implements ICommonBusinessItem.AggregationFunction
	Public Property DataType As Type Implements ICommonBusinessItem.DataType
	Public Property CellDoubleClickAction As CellDoubleClickAction Implements ICommonBusinessItem.CellDoubleClickAction
	Public Property Translations As List(Of ITranslation) Implements ITranslable.Translations
	Public Property Description As String Implements ICommonBusinessItem.Description
	Public Property ObjectNature As ObjectNature Implements ICommonBusinessItem.ObjectNature
	Public Property LovEnabled As Boolean? Implements ICommonBusinessItem.LovEnabled
	Public Property FontProperties As IFontProperties Implements ICommonBusinessItem.FontProperties
	Public Property UrlDocumentation As String Implements ICommonBusinessItem.UrlDocumentation
	Public Property Documentation As String
	<NoSerialize> Friend Property Dashboard As Dashboard
	Public Property IdColumn As IExpression Implements ICommonBusinessItem.IdColumn
	Public Property IdParentColumn As IExpression Implements ICommonBusinessItem.IdParentColumn
	Public Property ForbiddenTables As IEnumerable(Of String) Implements ICommonBusinessItem.ForbiddenTables

	''' <summary>
	''' Keeps Definition bound to the same catalog as the item; a Nothing Definition is skipped.
	''' </summary>
	Friend Sub SetCatalog(cat As ICommonCatalog)
		Me.Catalog = cat
		If Definition IsNot Nothing Then
			Definition.Catalog = cat
		End If
	End Sub

	Public Function ReadDocumentation() As String Implements ICommonBusinessItem.ReadDocumentation
		Return Me.Documentation
	End Function

	Public Sub WriteDocumentation(text As String) Implements ICommonBusinessItem.WriteDocumentation
		Me.Documentation = text
	End Sub

	Public Function IsDocumented() As Boolean Implements IDocumentableTreeItem.IsDocumented
		' An item with its own non-empty Documentation counts as documented; otherwise the result
		' depends on whether any descendant is documented, so an undocumented item with no
		' documented descendants gives False.
		If Not Documentation.IsNotNullOrEmpty() Then
			Return Me.AllDescendants().Any(Function(item As ICommonBusinessItem) item.IsDocumented())
		Else
			Return True
		End If
	End Function

	Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
		' OfType drops any children that do not implement IDocumentableTreeItem.
		Return Me.Items.EmptyIfNull().OfType(Of IDocumentableTreeItem)()
	End Function

	Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements IDocumentableTreeItem.DocumentationParent
		' This fallback parent is the catalog only when it exists and has documentation
		' configured, otherwise Nothing; the CType requires the catalog to be an ICommonCatalog.
		Dim catalog = If(Me.Catalog IsNot Nothing AndAlso CType(Me.Catalog, ICommonCatalog).IsDocumentationConfigured,
						 Me.Catalog, Nothing)

		If Me.Dashboard IsNot Nothing Then
			' Reference comparison: when this item is the dashboard's root UserBusinessItems, its
			' parent is the fallback catalog; any other item looks up its parent in the dashboard
			' container.
			If Me Is Me.Dashboard.UserBusinessItems Then
				Return catalog
			Else
				Return Me.Dashboard.UserBusinessItemsContainer.FindParentOf(Me)
			End If
		ElseIf Me.Catalog IsNot Nothing Then
			' The catalog's FindParentOf result is used, falling back to the configured catalog
			' when that is Nothing; an item with neither Dashboard nor Catalog has no parent.
			Return Me.Catalog.FindParentOf(Me).IfIsNull(catalog)
		Else
			Return Nothing
		End If
	End Function
End Class
