Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Catalogs used on the ODBC source (PostgreSQL): a filter on an item with no data type read as text,
''' and catalog views deployed after the views their queries read.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogViewsProbeTests
    Inherits OdbcDatabaseTests

    ''' <summary>
    ''' Builds a predicate on the Ciudad item with two values and checks its readable text: the item
    ''' name, then any operator wording (the pattern's '.+'), then Madrid and Sevilla in the order
    ''' given.
    ''' </summary>
    <Fact>
    Public Sub AFilterOnAnItemWithoutDataTypeWhoseDefinitionNamesItReadsAsText()
        ' Single throws unless the shared catalog of the catalog query tests holds exactly one
        ' business item named Ciudad, so the test also relies on that name being unique.
        Dim ciudad = CatalogQueryTests.Catalog().AllBusinessItems.Single(Function(bi) bi.Name = "Ciudad")
        Assert.Matches("^Ciudad .+ Madrid.+Sevilla", New Predicate(New ObjetoFiltrado(ciudad, {"Madrid", "Sevilla"})).ToReadableString)
    End Sub

    ''' <summary>
    ''' The view names sort the wrong way round for their dependency: a_top counts the rows of
    ''' b_base. Deploying in list or name order would create a_top before the view it reads exists.
    ''' </summary>
    <Fact>
    Public Sub ACatalogViewReadingAViewOfALaterNameDeploysAfterIt()
        ' DROP ... CASCADE also removes views left by an earlier run. The batch ends in SELECT 1
        ' so that it yields a single value for Scalar.
        Scalar("DROP SCHEMA IF EXISTS catalog_views CASCADE; CREATE SCHEMA catalog_views;" &
               " CREATE TABLE catalog_views.regions (id int, name varchar(50)); SELECT 1")
        Dim top As New CommonTable("catalog_views", "a_top") With {.IsView = True,
            .SydadexSqlView = "SELECT count(*) AS n FROM catalog_views.b_base".ToSydadexConsulta}
        Dim base As New CommonTable("catalog_views", "b_base") With {.IsView = True,
            .SydadexSqlView = "SELECT name FROM catalog_views.regions".ToSydadexConsulta}
        Dim deploy As New DeployCatalogAction(New CommonCatalog With {.DataSource = Source(), .Dialect = SqlDialect.Ansi,
            .Tables = New List(Of ITable) From {top, base}}, Source())
        Engine().Execute(deploy)
        Assert.Equal(ActionStatus.Correct, deploy.Status)
        ' Two rows in information_schema.views for the schema means both views were created, so
        ' the deploy put b_base ahead of a_top.
        Assert.Equal(2L, CLng(Scalar("SELECT count(*) FROM information_schema.views WHERE table_schema = 'catalog_views'")))
    End Sub
End Class
