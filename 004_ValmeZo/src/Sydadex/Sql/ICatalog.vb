Imports ValmeZo

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Its IContainer items are business items, while Tables, Joins, DataSource and Dialect
    ''' describe the database those items are built on.
    ''' </summary>
    Public Interface ICatalog
        Inherits IContainer(Of IBusinessItem), IDocumentableTreeItemContainer, IParameterDependent, IAuthorizable

        Property DataSource As IDataSource
        ''' <summary>
        ''' Unlike IDataSource.Dialect, which is Nothing when no dialect is given, this Dialect is
        ''' not nullable, so it always holds a SqlDialect value.
        ''' </summary>
        Property Dialect As SqlDialect
        Property Tables As List(Of ITable)
        Property Joins As List(Of IJoin)
        Property DefaultFilterTypeForColumns As FilterType
        Property TableFilter As String
        Property DefaultLanguage As Languages
        Property SecondaryLanguages As IEnumerable(Of Languages)
        Property DocumentationUrl As Uri
        Property DocumentationLocation As IDirectoryLocation
        Property ApiResourceRoot As IApiResource
        Property Routines As IEnumerable(Of Routine)
        Property User As AuthenticatedUser
    End Interface
End Namespace
