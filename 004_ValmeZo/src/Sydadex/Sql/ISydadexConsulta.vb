Imports ValmeZo

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A Sydadex SQL query (a SELECT, plain or over a catalog: FROM DATABASE catalog).
    ''' ICronoConsulta is its old name: the statement class implements ICronoConsulta, and so is
    ''' reached under both names.
    ''' </summary>
    Public Interface ISydadexConsulta
        ''' <summary>The query text in Sydadex SQL.</summary>
        ReadOnly Property SydadexSql As String
        ''' <summary>Name of the catalog the query reads from (FROM DATABASE name), or Nothing.</summary>
        ReadOnly Property CatalogName As String
        Property Catalog As ICommonCatalog
        ReadOnly Property Columns As IEnumerable(Of ISydadexColumn)
        ''' <summary>The WHERE condition, or Nothing.</summary>
        ReadOnly Property Predicates As IExpression
        ReadOnly Property IsSelectAll As Boolean
        ReadOnly Property IsSelectDistinct As Boolean
        ReadOnly Property IsTop As Boolean
        ReadOnly Property TopLimit As Integer
        ReadOnly Property IsPercent As Boolean
        ''' <summary>The query in the target SQL with the given variables replaced by their values.</summary>
        Function ApplyVariables(variables As IEnumerable(Of ISqlVariable), dialect As SqlDialect) As String
    End Interface
End Namespace
