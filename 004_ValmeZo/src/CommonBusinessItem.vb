' Holds the metadata of one business item: its name, defining expression, list-of-values settings,
' geography and map links, display formatting, authorizations and child items. Documentation is
' not stored on the item. Reading and writing it go through the CommonCatalog member, and the
' parent is found by asking Catalog. IsDocumented and DocumentationItems walk the child items, so
' one item's answer depends on its whole subtree.
Imports Sydadex.Sql
Imports System.ComponentModel

<SerializationPriority(SerializationPriorities.Custom)>
Public Class CommonBusinessItem
    Implements ICommonBusinessItem, IInitialize

    Public Overridable Property Translations As List(Of ITranslation) Implements ICommonBusinessItem.Translations

    ''' <summary>
    ''' Nullable, so Nothing (never set) stays distinct from an explicit False.
    ''' </summary>
    Public Overridable Property LovEnabled As Boolean? Implements ICommonBusinessItem.LovEnabled

    Public Property LovOrderBy As IExpression Implements ICommonBusinessItem.LovOrderBy

    Public Overridable Property Name As String Implements ICommonBusinessItem.Name

    Public Property Format As IFormat Implements ICommonBusinessItem.Format

    Public Overridable Property Definition As IExpression Implements ICommonBusinessItem.Definition

    Public Overridable Property Catalog As ICatalog Implements ICommonBusinessItem.Catalog

    Public Property IsGeographyDimension As Boolean Implements ICommonBusinessItem.IsGeographyDimension

    ''' <summary>
    ''' Private with an Implements clause, so it can be read or set only through an IBusinessItem
    ''' reference, not on this class directly.
    ''' </summary>
    Private Property GeographyType As GeographyType Implements IBusinessItem.GeographyType

    Public Property GeographyLatitudeField As IExpression Implements ICommonBusinessItem.GeographyLatitudeField

    Public Property GeographyLongitudeField As IExpression Implements ICommonBusinessItem.GeographyLongitudeField

    Public Property MapPath As String Implements ICommonBusinessItem.MapPath

    Public Property MapAttribute As String Implements ICommonBusinessItem.MapAttribute

    Public Property GeographyIdFieldLinkToMapAttribute As IExpression Implements ICommonBusinessItem.GeographyIdFieldLinkToMapAttribute

    Public Property Guid As String Implements ICommonBusinessItem.Guid

    Public Property AlternativeGuids As List(Of String) Implements ICommonBusinessItem.AlternativeGuids

    Public Property Description As String Implements ICommonBusinessItem.Description

    ''' <summary>
    ''' A new item starts with ObjectNature.Default unless a caller or subclass assigns another
    ''' value.
    ''' </summary>
    Public Overridable Property ObjectNature As ObjectNature = ObjectNature.[Default] Implements ICommonBusinessItem.ObjectNature

    Public Property Authorizations As IEnumerable(Of IAuthorization) Implements ICommonBusinessItem.Authorizations

    Public Overridable Property Items As IEnumerable(Of IBusinessItem) Implements ICommonBusinessItem.Items

    Public Property LovPredicate As IExpression Implements ICommonBusinessItem.LovPredicate

    ''' <summary>
    ''' List-of-values ordering is ascending unless changed.
    ''' </summary>
    Public Property LovOrderMode As OrderMode = OrderMode.Asc Implements ICommonBusinessItem.LovOrderMode

    Public Property Hyperlink As IExpression Implements ICommonBusinessItem.Hyperlink

    Public Property HyperlinkMode As HyperlinkMode Implements ICommonBusinessItem.HyperlinkMode

    Public Property ConditionalFormatting As String Implements ICommonBusinessItem.ConditionalFormatting

    Public Property BackgroundColor As NamedColor Implements ICommonBusinessItem.BackgroundColor

    Public Property AggregationFunction As AggregationTypes Implements ICommonBusinessItem.AggregationFunction

    Public Property DataType As Type Implements ICommonBusinessItem.DataType

    Public Property CellDoubleClickAction As CellDoubleClickAction Implements ICommonBusinessItem.CellDoubleClickAction

    Public Property FontProperties As IFontProperties Implements ICommonBusinessItem.FontProperties

    Public Property UrlDocumentation As String Implements ICommonBusinessItem.UrlDocumentation

    Public Property IdColumn As IExpression Implements ICommonBusinessItem.IdColumn

    Public Property IdParentColumn As IExpression Implements ICommonBusinessItem.IdParentColumn

    Public Property ForbiddenTables As IEnumerable(Of String) Implements ICommonBusinessItem.ForbiddenTables

    ''' <summary>
    ''' Empty in the base class, so calling it here has no effect; subclasses override it to do
    ''' their own set-up.
    ''' </summary>
    Public Overridable Sub Initialize() Implements IInitialize.Initialize

    End Sub

    ''' <summary>
    ''' Shows the item by its Name, which gives Nothing while Name is unset.
    ''' </summary>
    Public Overrides Function ToString() As String
        Return Me.Name
    End Function

    ''' <summary>
    ''' Private with an Implements clause, so callers reach it only through IDocumentable; the text
    ''' comes from the CommonCatalog member rather than a field.
    ''' </summary>
    Private Function ReadDocumentation() As String Implements IDocumentable.ReadDocumentation
        Return Me.CommonCatalog.ReadDocumentationOf(Me)
    End Function

    Public Sub WriteDocumentation(text As String) Implements IDocumentable.WriteDocumentation
        Me.CommonCatalog.WriteDocumentationFor(Me, text)
    End Sub

    ''' <summary>
    ''' The item's own documentation is checked first. Only when it has none are all descendants
    ''' scanned, and Any stops at the first documented one. A leaf with no documentation therefore
    ''' returns False.
    ''' </summary>
    Public Function IsDocumented() As Boolean Implements IDocumentable.IsDocumented
        If Me.ExistsDocumentation() Then Return True
        Return Me.AllDescendants().Any(Function(item As ICommonBusinessItem) item.IsDocumented)
    End Function

    Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
        ' Items that do not implement IDocumentableTreeItem are left out; a leaf item has none.
        Return Me.Items.EmptyIfNull.OfType(Of IDocumentableTreeItem)()
    End Function

    ''' <summary>
    ''' The catalog searches for the container that holds this item, so Catalog must be set; a call
    ''' on Nothing throws.
    ''' </summary>
    Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements IDocumentableTreeItem.DocumentationParent
        Return Catalog.FindParentOf(Me)
    End Function
End Class
