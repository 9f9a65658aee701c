Imports System.Data
Imports Sydadex.Sql
Imports ValmeZo

''' <summary>A task of catalog_q.tareas, read by the entity layer.</summary>
<TableName("catalog_q.tareas", GetType(TareasDatabase))>
Public Interface ITarea
    <PrimaryKey> Property Codigo As String
    Property Hecha As Boolean
End Interface

''' <summary>
''' Filter and result type of the Boolean test: an instance with only Hecha set goes to GetEntities,
''' and the test reads the Codigo of each entity returned.
''' </summary>
Public Class Tarea
    Inherits Entity
    Implements ITarea
    Public Property Codigo As String Implements ITarea.Codigo
    Public Property Hecha As Boolean Implements ITarea.Hecha
End Class

Public Class TareasDatabase
    Inherits Database
End Class

''' <summary>
''' Rows and filters of the queries over the catalog of the PostgreSQL schema catalog_q: SELECT and SELECT ALL,
''' the union of a predicate group, calculated columns with errors, and Boolean values of entity filters.
''' </summary>
Partial Public Class CatalogQueryTests

    ''' <summary>
    ''' Runs sql on the catalog's own engine context and joins each row's values with "|", so a row
    ''' reads like "Lyon|100.00".
    ''' </summary>
    Private Shared Function Rows(cat As ICommonCatalog, sql As String) As IEnumerable(Of String)
        Return cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext)).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray))
    End Function

    ''' <summary>
    ''' Ciudad comes once per client, and Madrid and Sevilla have three clients each; cut to 3 rows,
    ''' the distinct query gives the three cities, while IsSelectAll keeps the repeats and gives
    ''' Lyon, Madrid, Madrid.
    ''' </summary>
    <Fact>
    Public Sub ACatalogQueryGivesEachCombinationOnceAndWithAllEveryRow()
        Dim cat = Catalog()
        Dim query As New Query(cat, "SELECT [Ciudad] FROM DATABASE [Ventas]")
        query.Columns.First.OrderByPosition = 1
        query.TopFilter = New TopFilter With {.IsEnabled = True, .Limit = 3}
        Assert.Equal({"Lyon", "Madrid", "Sevilla"}, Rows(cat, query.SydadexSql))
        query.IsSelectAll = True
        Assert.Equal({"Lyon", "Madrid", "Madrid"}, Rows(cat, query.SydadexSql))
    End Sub

    ''' <summary>
    ''' The result is keyed by Ciudad and holds the summed Importe as each value, e.g. Madrid 30 + 7
    ''' + 5 = 42.00; sorting the pairs keeps the check independent of the dictionary's enumeration
    ''' order.
    ''' </summary>
    <Fact>
    Public Sub TheDictionaryRouteOfTheApiGivesOneKeyForEachValue()
        Dim cat = Catalog()
        cat.ApiResourceRoot = New ApiResource With {.Path = "", .Items = {New ApiResource With {.Path = "ciudades", .AllowGET = True,
            .Data = New ApiData With {.Name = "Ciudades", .DirectoryKind = ApiDirectoryKind.Dictionary, .Expression = "[Ciudad]".ToExpression,
                                      .Items = {New ApiData With {.Name = "Importe", .Expression = "[Importe]".ToExpression}}}}}}
        Dim result = CType(New ApiService(cat).Get("ciudades"), Dictionary(Of Object, Object))
        Assert.Equal({"Lyon=100.00", "Madrid=42.00", "Sevilla=87.00"}, result.Select(Function(kv) $"{kv.Key}={kv.Value}").Order)
    End Sub

    <Fact>
    Public Sub APredicateGroupResetAndRefilledIsWrittenWithAnd()
        Dim cat = Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat, "SELECT [Cliente] FROM DATABASE [Ventas] WHERE [Ciudad] = 'Lyon'")
        ' Clears the group read from the WHERE; if the Lyon condition stayed, no client could also
        ' be Madrileño and the query would return no rows.
        query.Predicates.UpdateMultiPredicate(Nothing)
        query.Predicates.Predicados.AddPredicate(items("Madrileños"))
        query.Predicates.Predicados.AddPredicate(items("DesdeFebrero"))
        ' Madrileños gives Ana, Alba and Adela, and each has an order that meets DesdeFebrero; the
        ' readable text must join the two predicates with the AND literal.
        Assert.Equal({"Adela", "Alba", "Ana"}, Rows(cat, query.SydadexSql).Order)
        Assert.Contains(Language.Literals.AndLowerCase, query.Predicates.ToReadableString)
    End Sub

    <Fact>
    Public Sub APredicateTakenOutOfAGroupNoLongerAsksItToUpdate()
        Dim items = Catalog().AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim group As New MultiPredicate
        group.Predicados.AddPredicate(items("Madrileños"))
        Dim old = group.Predicados.Single
        group.Predicados.Replace(old, Predicate.CreatePredicate(items("DesdeFebrero")))
        Dim asked = 0
        AddHandler group.Predicados.SolicitudActualizarEvent, Sub(sender, e) asked += 1
        ' The handler is added after Replace, and disabling the replaced predicate must not raise
        ' the group's update request, because that predicate no longer belongs to the group.
        old.IsEnabled = False
        Assert.Equal(0, asked)
        ' Predicates moved into a group of their own, as FilterColumn does with an OR group, are deleted from that group.
        Dim inner As New MultiPredicate(group.Predicados)
        group.SubPredicates = {inner}
        inner.Predicados.Single.Delete()
        Assert.Empty(inner.Predicados)
    End Sub

    <Fact>
    Public Sub ACalculatedColumnNamingAnUnknownItemIsDisabled()
        Dim cat = Catalog()
        ' Totl names no item, so only Mal has an error; DisableColumnsWithErrors turns that column
        ' off, and the rest still runs, with Lyon's 100.00 doubled to 200.00.
        Dim query As New Query(cat, "SELECT [Ciudad], [Importe] AS [Total], CALCULATE [Total] * 2 AS [Doble], CALCULATE [Totl] * 2 AS [Mal] FROM DATABASE [Ventas]")
        query.DisableColumnsWithErrors()
        Assert.Equal({"Ciudad", "Total", "Doble"}, query.Columns.Where(Function(c) c.IsEnabled).Select(Function(c) c.Alias))
        Assert.Contains("Lyon|100.00|200.00", Rows(cat, query.SydadexSql))
    End Sub

    <Fact>
    Public Sub AQueryOverJoinsDeclaredBothWaysFindsItsStartingTable()
        Dim cat = Catalog()
        ' Adds the reverse of the p.cliente = c.id join and initializes again; Ana's Cantidad is 2
        ' + 1 + 3 = 6 from orders 10 and 11, and clients with no lines are absent.
        cat.Joins.Add(Join("c", "id", "p", "cliente"))
        cat.Initialize()
        Assert.Equal({"Ana|6", "Eva|5", "Luis|1"}, Rows(cat, New Query(cat, "SELECT [Cliente], [Cantidad] FROM DATABASE [Ventas]").SydadexSql).Order)
    End Sub

    <Fact>
    Public Sub AnEntityFilterWithABooleanValueRunsAndIsValidTSql()
        Assert.True(Schema.Value)
        Scalar("DROP TABLE IF EXISTS catalog_q.tareas; CREATE TABLE catalog_q.tareas (""Codigo"" varchar(10) PRIMARY KEY, ""Hecha"" boolean);
                INSERT INTO catalog_q.tareas VALUES ('A', true), ('B', false); SELECT 1")
        Dim db As New TareasDatabase With {.Connection = Source()}
        Assert.Equal({"A"}, db.GetEntities(Of Tarea)(New Tarea With {.Hecha = True}).Select(Function(t) t.Codigo))
        ' Only the Hecha condition appears, written as 1 for True, so the unset Codigo adds no
        ' condition.
        Assert.Equal("SELECT * FROM [catalog_q].[tareas] WHERE [Hecha]=1", String.Join(" ", db.ExecutedSentences.Last.Transpile()))
    End Sub

End Class
