Imports System.Data
Imports System.IO
Imports System.Xml.Linq
Imports Sydadex.Sql
Imports DralaZa
Imports ValmeZo

''' <summary>
''' Queries over a catalog of the PostgreSQL schema catalog_q (paises, clientes, pedidos, lineas; joins
''' lineas -> pedidos -> clientes -> paises; business items in one folder per table), reached through
''' ODBC with the Ansi dialect: the jobs of the query editor, data panels and printable reports.
''' </summary>
<Collection("ODBC database")>
Public Class CatalogQueryTests
    Inherits OdbcDatabaseTests

    ''' <summary>
    ''' The first read of Value drops and rebuilds schema catalog_q with its sample rows; Lazy runs
    ''' the script once, so every catalog built here reads the same data. Importe sums per city to
    ''' Lyon 100, Madrid 30 + 7 + 5 = 42 and Sevilla 60 + 15 + 12 = 87, where Ana's 30 is orders 10
    ''' and 11.
    ''' </summary>
    Private Shared ReadOnly Schema As New Lazy(Of Boolean)(
        Function()
            Scalar("DROP SCHEMA IF EXISTS catalog_q CASCADE;
                    CREATE SCHEMA catalog_q;
                    CREATE TABLE catalog_q.paises (id integer PRIMARY KEY, nombre varchar(50));
                    CREATE TABLE catalog_q.clientes (id integer PRIMARY KEY, nombre varchar(50), ciudad varchar(50), pais integer);
                    CREATE TABLE catalog_q.pedidos (id integer PRIMARY KEY, cliente integer, fecha date, importe numeric(10,2));
                    CREATE TABLE catalog_q.lineas (id integer PRIMARY KEY, pedido integer, producto varchar(50), cantidad integer);
                    INSERT INTO catalog_q.paises VALUES (1, 'España'), (2, 'Francia');
                    INSERT INTO catalog_q.clientes VALUES (1, 'Ana', 'Madrid', 1), (2, 'Luis', 'Sevilla', 1), (3, 'Eva', 'Lyon', 2), (4, 'Alba', 'Madrid', 1),
                           (5, 'Andrés', 'Sevilla', 1), (6, 'Adela', 'Madrid', 1), (7, 'Amparo', 'Sevilla', 1);
                    INSERT INTO catalog_q.pedidos VALUES (10, 1, '2026-01-10', 25.50), (11, 1, '2026-02-01', 4.50), (12, 2, '2026-03-05', 60), (13, 3, '2026-01-20', 100), (14, 4, '2026-06-01', 7),
                           (15, 5, '2026-04-01', 15), (16, 6, '2026-02-02', 5), (17, 7, '2026-03-03', 12);
                    INSERT INTO catalog_q.lineas VALUES (1, 10, 'pan', 2), (2, 10, 'vino', 1), (3, 11, 'pan', 3), (4, 12, 'queso', 1), (5, 13, 'pan', 5);
                    SELECT 1")
            ' The value only shows that the script ran; callers assert that it is True.
            Return True
        End Function)

    ''' <summary>
    ''' Leaf item whose Definition is the expression parsed from definition over the table aliases
    ''' of Catalog, e.g. "SUM(p.importe)" for Importe; its Guid comes from Maths.CreateGuid(8).
    ''' </summary>
    Private Shared Function Item(name As String, definition As String) As CommonBusinessItem
        Return New CommonBusinessItem With {.Name = name, .Guid = Maths.CreateGuid(8), .Definition = definition.ToExpression}
    End Function

    ''' <summary>
    ''' Folder item: it holds items and has no Definition.
    ''' </summary>
    Private Shared Function Folder(name As String, ParamArray items As CommonBusinessItem()) As CommonBusinessItem
        Return New CommonBusinessItem With {.Name = name, .Guid = Maths.CreateGuid(8), .Items = items}
    End Function

    ''' <summary>
    ''' Join of two table aliases over one column each; column1 belongs to alias1 and column2
    ''' belongs to alias2.
    ''' </summary>
    Private Shared Function Join(alias1 As String, column1 As String, alias2 As String, column2 As String) As JoinBase
        Return New JoinBase With {.TableAlias1 = alias1, .TableAlias2 = alias2, .UsingColumnsTable1 = {column1}, .UsingColumnsTable2 = {column2}}
    End Function

    ''' <summary>The catalog as the catalog editor builds it, initialized.</summary>
    Friend Shared Function Catalog() As CommonCatalog
        ' Reading Schema.Value first makes sure the tables exist before the catalog reaches them
        ' through Source().
        Assert.True(Schema.Value)
        ' Joins chain lineas to pedidos to clientes to paises; Madrileños and DesdeFebrero are
        ' Boolean items used as predicates, and Importe and Cantidad are SUMs, so results hold one
        ' total per combination of the other columns.
        Dim cat As New CommonCatalog With {
            .Name = "Ventas", .DataSource = Source(), .Dialect = SqlDialect.Ansi, .LocalAuthenticationMode = SydadexAuthenticationMode.None,
            .Tables = New List(Of ITable) From {
                New CommonTable("catalog_q", "paises") With {.TableAlias = "s"}, New CommonTable("catalog_q", "clientes") With {.TableAlias = "c"},
                New CommonTable("catalog_q", "pedidos") With {.TableAlias = "p"}, New CommonTable("catalog_q", "lineas") With {.TableAlias = "l"}},
            .Joins = New List(Of IJoin) From {Join("l", "pedido", "p", "id"), Join("p", "cliente", "c", "id"), Join("c", "pais", "s", "id")},
            .Items = {Folder("Paises", Item("Pais", "s.nombre")),
                      Folder("Clientes", Item("Cliente", "c.nombre"), Item("Ciudad", "c.ciudad"), Item("IdCliente", "c.id"), Item("Madrileños", "c.ciudad = 'Madrid'")),
                      Folder("Pedidos", Item("Pedido", "p.id"), Item("Fecha", "p.fecha"), Item("Importe", "SUM(p.importe)"), Item("DesdeFebrero", "p.fecha >= '2026-02-01'")),
                      Folder("Lineas", Item("Producto", "l.producto"), Item("Cantidad", "SUM(l.cantidad)"))}}
        ' Initialize comes after tables, joins and items are set; the join test adds a join and
        ' calls it again before it queries.
        cat.Initialize()
        Return cat
    End Function

    ''' <summary>
    ''' The WHERE keeps A-named clients of Madrid or Sevilla whose orders fall in the BETWEEN range:
    ''' Ana 30, Andrés 15, Amparo 12, Adela 5, while Alba's only order falls outside it. Doble &gt;
    ''' 20 drops Adela (10), and ordered by Total descending, TOP 2 leaves Ana and Andrés.
    ''' </summary>
    <Fact>
    Public Sub ACatalogQueryReadsItemsOfFoldersWithCalculatedColumnFiltersOrderAndTop()
        Dim cat = Catalog()
        Dim query As New Query(cat, "SELECT TOP 2 [Cliente], [Ciudad], [Importe] AS [Total], CALCULATE [Total] * 2 AS [Doble] FROM DATABASE [Ventas]
WHERE [Pais] = 'España' AND [Ciudad] IN ('Madrid', 'Sevilla') AND [Fecha] BETWEEN '2026-01-01' AND '2026-05-31' AND [Cliente] LIKE 'A%'")
        query.FinalFilter = New ExpressionFilterable("[Doble] > 20".ToExpression)
        query.Columns.Single(Function(c) c.Alias = "Total").OrderByPosition = 1
        query.Columns.Single(Function(c) c.Alias = "Total").IsDescending = True
        Dim sql = query.SydadexSql
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(sql, cat.EngineContext))
        Assert.Equal({"Ana|Madrid|30.00|60.00", "Andrés|Sevilla|15.00|30.00"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    ''' <summary>
    ''' Madrileños and DesdeFebrero leave Ana only order 11 (4.50), Alba 7 and Adela 5; the final
    ''' filter &gt;= 5 drops Ana, and ordered by Cliente with TOP 2 the rows are Adela and then
    ''' Alba.
    ''' </summary>
    <Fact>
    Public Sub AQueryBuiltInTheEditorIsSavedAsSdlAndReadBackWhole()
        Dim cat = Catalog()
        Dim items = cat.AllBusinessItems.ToDictionary(Function(bi) bi.Name)
        Dim query As New Query(cat)
        query.Columns.AddColumna(items("Cliente"))
        query.Columns.AddColumna(items("Importe"))
        query.Predicates.Predicados.AddPredicate(items("Madrileños"))
        query.Predicates.Predicados.AddPredicate(items("DesdeFebrero"))
        query.Columns.First.OrderByPosition = 1
        query.FinalFilter = New ExpressionFilterable("[Importe] >= 5".ToExpression)
        query.TopFilter = New TopFilter With {.IsEnabled = True, .Limit = 2}
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath(), $"query-{Guid.NewGuid():N}.sdl"))
        file.SaveObject(Of Query)(query)
        Dim read = file.SydadexDeserialize(Of Query)()
        file.Delete()
        ' Catalog is assigned before SydadexSql is asked for, and the SQL produced must equal that
        ' of the saved query.
        read.Catalog = cat
        Assert.Equal(query.SydadexSql, read.SydadexSql)
        Assert.Equal({"Cliente", "Importe"}, read.Columns.Select(Function(c) c.Alias))
        Dim dt = cat.ExecuteQuery(New SydadexSqlExecutionRequest(read.SydadexSql, cat.EngineContext))
        Assert.Equal({"Adela|5.00", "Alba|7.00"}, dt.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)))
    End Sub

    ''' <summary>The catalog saved in its file, as the catalog editor saves it.</summary>
    Protected Shared Function CatalogFile() As FileInfo
        ' Writes a fresh Catalog() to a new temporary file; callers delete the file when they are
        ' done.
        Dim file As New FileInfo(Path.Combine(Path.GetTempPath(), $"ventas-{Guid.NewGuid():N}.catalog"))
        file.SaveObject(Of ICommonCatalog)(Catalog())
        Return file
    End Function

    ''' <summary>Clientes de Madrid (master, keyed by IdCliente) and their Pedidos (detail).</summary>
    Private Shared Function MasterDetail(cat As ICommonCatalog) As LinkedQueries
        ' The master rows are the Madrid clients 1 Ana, 4 Alba and 6 Adela; IsKey on IdCliente
        ' marks the column that the detail rows carry.
        Dim master As New LinkedQuery(cat, "SELECT [IdCliente], [Cliente] FROM DATABASE [Ventas] WHERE [Ciudad] = 'Madrid'") With {.Name = "Clientes"}
        master.Columns.First.IsKey = True
        master.Items = {New LinkedQuery(cat, "SELECT [Pedido], [Importe] FROM DATABASE [Ventas]") With {.Name = "Pedidos"}}
        Return New LinkedQueries With {.Catalog = cat, .Items = {master}}
    End Function

    ''' <summary>
    ''' Each detail row starts with its master's key, e.g. 1|10|25.50 for Ana's order 10; the
    ''' Pedidos table holds all 8 orders, not only the four of Madrid clients, so the test selects
    ''' rows by the key prefix.
    ''' </summary>
    <Fact>
    Public Sub ALinkedQueryGivesEachMasterOnceWithItsDetails()
        Dim file = CatalogFile()
        Dim cat = Catalog()
        Dim report As New PrintableReport With {.LinkedQueries = MasterDetail(cat)}
        report.Initialize()
        report.SetCatalog(cat, file.ToFileLocation)
        Dim data = report.CreateDataSet(True)
        file.Delete()
        Dim rows = Function(name As String) data.Tables(name).Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).OrderBy(Function(t) t).ToList
        Assert.Equal({"1|Ana", "4|Alba", "6|Adela"}, rows("Clientes"))
        Assert.Equal({"1|10|25.50", "1|11|4.50"}, rows("Pedidos").Where(Function(r) r.StartsWith("1|")))
        Assert.Equal(8, data.Tables("Pedidos").Rows.Count)
    End Sub

    ''' <summary>
    ''' The report reads its catalog back from the file, and the layout binds a label in the detail
    ''' band to Cliente with Clientes as the data member, so the CSV holds one line per Madrid
    ''' client.
    ''' </summary>
    <Fact>
    Public Sub APrintableReportSavedAndOpenedAgainExportsItsLinkedQuery()
        Dim catalogFile = Me.CatalogFile()
        Dim report As New PrintableReport With {.LinkedQueries = MasterDetail(catalogFile.SydadexDeserialize(Of ICommonCatalog)()),
            .CatalogLocation = catalogFile.ToFileLocation,
            .Layout = XDocument.Parse("<XtraReportsLayoutSerializer DataMember=""Clientes""><Bands>
                <Item1 ControlType=""DetailBand"" Name=""Detail""><Controls>
                  <Item1 ControlType=""XRLabel"" Name=""nombre""><ExpressionBindings><Item1 PropertyName=""Text"" Expression=""[Cliente]""/></ExpressionBindings></Item1>
                </Controls></Item1></Bands></XtraReportsLayoutSerializer>")}
        Dim folder = Directory.CreateTempSubdirectory("report")
        Dim prn As New FileInfo(Path.Combine(folder.FullName, "Madrid.prn"))
        ' SaveAs must succeed before the generate action reads the .prn file.
        Assert.True(report.SaveAs(prn.ToFileLocation))
        Call New EngineContext().Execute(New GeneratePrintableReportAction With {.SourceFile = prn, .OutputDirectory = folder, .Extension = FileExtensions.Csv})
        Dim lines = IO.File.ReadAllLines(Path.Combine(folder.FullName, "Madrid.csv"))
        catalogFile.Delete()
        folder.Delete(True)
        Assert.Equal({"Adela", "Alba", "Ana"}, lines.OrderBy(Function(l) l))
    End Sub

    ''' <summary>
    ''' The dashboard opens the catalog from its file, and both panels sit on one sheet, so a
    ''' selection in the first panel can filter the second.
    ''' </summary>
    <Fact>
    Public Sub ADataPanelOverACatalogReadFromItsFilePivotsAndFiltersTheNextPanelWithItsSelection()
        Dim file = CatalogFile()
        Dim sheet = New Dashboard(file).NewReport().NewSheet()
        Dim byCity = sheet.NuevoPanel("SELECT [Pais], [Ciudad], [Importe] FROM DATABASE [Ventas]")
        byCity.Type = PanelType.PivotTable
        byCity.ExcuteAsync()
        ' DataTableActivo is the pivoted table, with one Importe column per Pais; Lyon's España
        ' cell is empty because Lyon's only sale is under Francia.
        Dim pivot = byCity.DataTableActivo
        Dim clients = sheet.NuevoPanel("SELECT [Cliente], [Importe] FROM DATABASE [Ventas]")
        ' Rows are selected in the unpivoted DataTable, which still has Ciudad; the selection is
        ' set before the second panel runs, and that panel then shows only Sevilla clients: Luis
        ' 60, Andrés 15 and Amparo 12.
        byCity.RowsSeleccionadas = byCity.DataTable.Rows.Cast(Of DataRow).Where(Function(r) CStr(r("Ciudad")) = "Sevilla").ToList
        clients.ExcuteAsync()
        file.Delete()
        Assert.Equal({"Ciudad", "Importe España", "Importe Francia"}, pivot.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Equal({"Lyon||100.00", "Madrid|42.00|", "Sevilla|87.00|"}, pivot.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).OrderBy(Function(t) t))
        Assert.Equal({"Amparo|12.00", "Andrés|15.00", "Luis|60.00"}, clients.DataTable.Rows.Cast(Of DataRow).Select(Function(r) String.Join("|", r.ItemArray)).OrderBy(Function(t) t))
    End Sub

End Class
