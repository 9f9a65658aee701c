Imports ValmeZo

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Brings together many roles through its inherited interfaces, including nesting further
    ''' business items through IContainer(Of IBusinessItem), belonging to a catalog and carrying its
    ''' own authorization rules.
    ''' </summary>
    Public Interface IBusinessItem
        Inherits IContainer(Of IBusinessItem), ICatalogChild, IFormula, IFormatable, ITranslable, IAuthorizable, IArtifactBase

        Property AlternativeGuids As List(Of String)
        ''' <summary>
        ''' GeographyType says which geographic datum the item holds; the latitude, longitude and
        ''' id-link fields are expressions, not fixed values.
        ''' </summary>
        Property GeographyType As GeographyType
        Property IsGeographyDimension As Boolean
        Property GeographyLatitudeField As IExpression
        Property GeographyLongitudeField As IExpression
        Property GeographyIdFieldLinkToMapAttribute As IExpression
        Property MapPath As String
        Property MapAttribute As String
        ''' <summary>
        ''' LovOrderBy and LovPredicate are expressions, and LovOrderMode gives the OrderMode used
        ''' with them.
        ''' </summary>
        Property LovOrderBy As IExpression
        Property LovPredicate As IExpression
        Property LovOrderMode As OrderMode
        Property Hyperlink As IExpression
        Property HyperlinkMode As HyperlinkMode
        Property ConditionalFormatting As String
    End Interface
End Namespace
