' Builds the table side of the database explorer tree, from the tables folder down to each table's
' columns, keys, constraints and indexes. Each level's ConstructorNodos turns the objects the base
' node yields into the next node type: folder to NodoDbEsquema, schema to NodoDbTabla, and table
' to its four sub-folders. All nodes share the same Proyecto and IDataSource and resolve
' Project.ExecutionHandler(DataSource) only when a command runs. Destructive commands that use
' ExecuteInteractive pass a status callback, so the parent refreshes only after a Correct result.
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles
Imports ValmeZo

Namespace View
''' <summary>
''' Root folder of tables. Its commands act on the whole data source, while the DbInfo it receives
''' is only handed down to the schema nodes.
''' </summary>
Class NodeEtlDatabaseTables
    Inherits NodeDatabaseTables
    Private ReadOnly Project As Proyecto
    Private ReadOnly DataSource As IDataSource
    Private ReadOnly GenerateStriptOfTableCreationCommand As Comando
    Private ReadOnly DropTablesCommand As Comando

    Public Sub New(p As Proyecto, info As DbInfo, ds As IDataSource)
        MyBase.New(ds)
        Project = p
        DataSource = ds
        GenerateStriptOfTableCreationCommand = New Comando(ValmeZo.Language.Literals.GenerateTableCreationScript, Sub() Me.GenerateStriptOfTableCreation())
        DropTablesCommand = New Comando(ValmeZo.Language.Literals.DropTables, Sub() GetExecutionHandler().DropTables())
        ' Appends to whatever commands the base node defined, tolerating a Nothing list.
        Comandos = Comandos.EmptyIfNull.Concat({GenerateStriptOfTableCreationCommand, DropTablesCommand})
        ConstructorNodos = Function(o) CType(New NodoDbEsquema(Project, info, ds, CType(o, SchemaInfo)), Nodo)
    End Sub


    Private Function GetExecutionHandler() As ProjectExecutionHandler
        Return Project.ExecutionHandler(DataSource)
    End Function

    ''' <summary>
    ''' Generates the creation script for every table the handler can read. When TryGetAllTablesInfo
    ''' returns Nothing, the method just returns without producing a script.
    ''' </summary>
    Private Sub GenerateStriptOfTableCreation()
        Dim h = GetExecutionHandler()
        Dim tks = h.TryGetAllTablesInfo
        If tks IsNot Nothing Then
            h.GenerateCreateTablesScript(tks)
        End If
    End Sub

End Class
''' <summary>
''' Schema node. Unlike the root folder, its script and drop commands work only on this schema's
''' tables.
''' </summary>
Class NodoDbEsquema
    Inherits NodeDatabaseSchema
    Private ReadOnly Project As Proyecto
    Private ReadOnly DbInfo As DbInfo
    Private ReadOnly DataSource As IDataSource
    Private ReadOnly GenerateStriptOfTableCreationCommand As Comando
    Private ReadOnly DropTablesCommand As Comando
    Protected ReadOnly ShowDataModelDiagramCommand As Comando

    Public Sub New(pyto As Proyecto, dbInfo As DbInfo, ds As IDataSource, schema As SchemaInfo)
        MyBase.New(schema)
        Project = pyto
        Me.DbInfo = dbInfo
        DataSource = ds
        GenerateStriptOfTableCreationCommand = New Comando(ValmeZo.Language.Literals.GenerateTableCreationScript, Sub() Project.ExecutionHandler(DataSource).GenerateCreateTablesScript(Schema.TryGetTables()))
        DropTablesCommand = New Comando(ValmeZo.Language.Literals.DropTables, Sub() Schema.DropTables(Project, DataSource))
        ShowDataModelDiagramCommand = New Comando(ValmeZo.Language.Literals.ShowDataModel, AddressOf ShowDataModelDiagram) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/branch.png")}
        Comandos = Comandos.EmptyIfNull.Concat({ShowDataModelDiagramCommand, GenerateStriptOfTableCreationCommand, DropTablesCommand})
        ConstructorNodos = Function(o) CType(New NodoDbTabla(Project, dbInfo, ds, CType(o, TableInfo)), Nodo)
        ' Only tables whose full name matches the project's wildcard TableFilter become children,
        ' so a filtered-out table gets no node even though it exists in the schema.
        ObtenedorHijos = Function() From t In Schema.Tables Where t.FullTableName.MatchWildCards(Project.TableFilter)
    End Sub

    Private Sub ShowDataModelDiagram()
        PanelDataModelDiagram.Show(Schema, Project)
    End Sub

End Class
Class NodoDbTabla
    Inherits NodeDatabaseTable
    Private ReadOnly Proyecto As Proyecto
    Private ReadOnly DbInfo As DbInfo
    Private ReadOnly DataSource As IDataSource
    Private ReadOnly OpenFileCommand As Comando
    Private ReadOnly ShowValuesCommand As Comando
    Private ReadOnly ShowValuesLimitCommand As Comando
    Private ReadOnly CountValuesCommand As Comando
    Private ReadOnly ShowStatisticsCommand As Comando
    Private ReadOnly DropCommand As Comando
    Private ReadOnly UsesInCatalogsCommand As Comando
    Private ReadOnly ShowDiagramCommand As Comando

    ''' <summary>
    ''' Finds the project statement that defines this table, searching views or tables by full name
    ''' according to IsView. Nothing disables Open and Uses in catalogs, and BindVisibility also
    ''' hides the latter.
    ''' </summary>
    Private ReadOnly Property Instruccion As TableOrViewStatementInfo
        Get
            If Table.IsView Then
                Return Proyecto.BuscarVista(Table.FullTableName)
            Else
                Return Proyecto.BuscarTabla(Table.FullTableName)
            End If
        End Get
    End Property

    Public Sub New(pyto As Proyecto, dbinfo As DbInfo, ds As IDataSource, tabla As TableInfo)
        MyBase.New(tabla)
        Proyecto = pyto
        Me.DbInfo = dbinfo
        DataSource = ds
        OpenFileCommand = New Comando(ValmeZo.Language.Literals.Open, Sub() Me.AbrirEnEditor(Instruccion), Function() Instruccion IsNot Nothing)
        ShowValuesCommand = New Comando(ValmeZo.Language.Literals.ShowValues, Sub() Paneles.PanelValores.Mostrar(DataSource, Table, Proyecto.MaxRows), Function() DataSource IsNot Nothing) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/view.png")}
        ' Unlike ShowValuesCommand, which is capped by Proyecto.MaxRows, this command runs a fixed
        ' top-1000 select built from the table identifier.
        ShowValuesLimitCommand = New Comando(ValmeZo.Language.Literals.ShowValuesParenthesesOnlyThousandRows, Sub() Paneles.PanelValores.Mostrar(DataSource, Table.Identifier.SelectTopSql(1000)), Function() DataSource IsNot Nothing) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/view.png")}
        CountValuesCommand = New Comando(ValmeZo.Language.Literals.CountValues, Sub() Paneles.PanelValores.Mostrar(DataSource, Table.Identifier.SelectCountSql))
        ShowStatisticsCommand = New Comando(ValmeZo.Language.Literals.ShowStatistics, Sub() Proyecto.ExecutionHandler(DataSource).ShowStatistics(New Wpf.Paneles.PanelDataTableStatisticsOptions() With {.TableName = Table.Identifier.FullName})) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/document_pulse.png")}
        DropCommand = New Comando(ValmeZo.Language.Literals.Delete, Sub() DropTable()) With {.Icono = Recursos.BitmapImage("/Resources/img/32x32/delete2.png")}
        UsesInCatalogsCommand = New Comando(ValmeZo.Language.Literals.UsesInCatalogs, Sub() PanelTableReferencesInCatalogs.Show(Instruccion), Function() Instruccion IsNot Nothing) With {.BindVisibility = True}
        ShowDiagramCommand = New Comando(ValmeZo.Language.Literals.ShowDiagram, Sub() PanelTableDiagram.Show(Instruccion, DbInfo, Table, New ProjectExecutionOptions(Proyecto, False) With {.DataSource = DataSource})) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/branch.png")}
        ComandoDobleClick = OpenFileCommand
        ' Menu order is fixed: open and catalog uses first, then refresh and data inspection, the
        ' diagram only for real tables, and Delete always last.
        Dim tc As IEnumerable(Of Comando) = {OpenFileCommand,
                UsesInCatalogsCommand, ActualizarCommand,
                ShowValuesCommand, ShowValuesLimitCommand,
                CountValuesCommand, ShowStatisticsCommand}
        If Not Table.IsView Then
            tc = tc.ConcatOne(ShowDiagramCommand)
        End If
        tc = tc.ConcatOne(DropCommand)
        MyBase.Comandos = tc
        ObtenedorHijos = Function()
                             Return New Object() {
                                     New NodoCarpetaCalumnas(Table, Proyecto, DataSource),
                                     New NodeForeignKeyFolder(Table, Proyecto, DataSource),
                                     New NodeConstraintsFolder(Table, Proyecto, DataSource),
                                     New NodeIndexesFolder(Table, Proyecto, DataSource)}
                         End Function
        ' The children built above are already nodes, so the factory only casts them.
        ConstructorNodos = Function(n) CType(n, Nodo)
        Dropable = True
        RefreshIcon()
    End Sub

    ''' <summary>
    ''' Drops a view or a table with the matching if-exists action and runs it interactively. The
    ''' callback refreshes the parent only when the drop ended Correct and the parent is a
    ''' NodoDbEsquema; any other parent is left as it is.
    ''' </summary>
    Public Sub DropTable()
        Dim c As EngineAction = Nothing
        If Table.IsView Then
            c = New DropViewIfExistsAction(Table.Identifier)
        Else
            c = New DropTableIfExistsAction(Table)
        End If
        Dim a = Sub(status As ExecutionStatus)
                    If status = ExecutionStatus.Correct AndAlso TypeOf NodoPadre Is NodoDbEsquema Then
                        NodoPadre.Cast(Of NodoDbEsquema).Actualizar()
                    End If
                End Sub
        Proyecto.ExecutionHandler(DataSource, a).ExecuteInteractive(c)
    End Sub
End Class
''' <summary>
''' Foreign-key folder of one table. Each child is a NodeEtlForeignKey bound to the same table,
''' project and data source.
''' </summary>
Class NodeForeignKeyFolder
    Inherits NodeDatabaseForeignKeysFolder
    Private ReadOnly Project As Proyecto
    Private ReadOnly DataSource As IDataSource
    Private ReadOnly DeleteAllCommand As Comando
    Public Sub New(table As TableInfo, pyto As Proyecto, ds As IDataSource)
        MyBase.New(table)
        Project = pyto
        DataSource = ds
        ConstructorNodos = Function(fk) New NodeEtlForeignKey(CType(fk, ForeignKey), table, Project, DataSource)
        DeleteAllCommand = New Comando(ValmeZo.Language.Literals.DeleteAllFemalePlural, Sub() DeleteAll())
        Comandos = Comandos.Concat({DeleteAllCommand})
    End Sub


    ''' <summary>
    ''' Drops only the constraints that are foreign keys, then refreshes this folder right after the
    ''' call returns rather than through a status callback.
    ''' </summary>
    Private Sub DeleteAll()
        Table.ForgetConstraints() 'Se fuerza la relectura para que incluya las constraints recién creadas
        Project.ExecutionHandler(DataSource).DropTableConstraints(Table.Identifier, Table.GetConstraints.Where(Function(c) c.IsForeignKey), True)
        Actualizar()
    End Sub

End Class
''' <summary>
''' Key node that appends a Delete command after the base node's commands.
''' </summary>
Class NodeEtlForeignKey
    Inherits NodeForeignKey
    Private ReadOnly Table As TableInfo
    Private ReadOnly Project As Proyecto
    Private ReadOnly DataSource As IDataSource
    Private ReadOnly DropCommand As Comando

    Public Sub New(fk As ForeignKey, table As TableInfo, pyto As Proyecto, ds As IDataSource)
        MyBase.New(fk, table)
        Me.Table = table
        Project = pyto
        DataSource = ds
        DropCommand = New Comando(ValmeZo.Language.Literals.Delete, AddressOf DropForeignKey) With {.Icono = Recursos.BitmapImage("/Resources/img/32x32/delete2.png")}
        MyBase.Comandos = MyBase.Comandos.Concat({DropCommand})
    End Sub

    ''' <summary>
    ''' Drops this one key interactively. The parent folder is refreshed on a Correct status and
    ''' skipped when the node has no parent.
    ''' </summary>
    Public Sub DropForeignKey()
        Dim a = Sub(status As ExecutionStatus)
                    If status = ExecutionStatus.Correct AndAlso NodoPadre IsNot Nothing Then
                        NodoPadre.Actualizar()
                    End If
                End Sub
        Project.ExecutionHandler(DataSource, a).ExecuteInteractive(New DropTableConstraintAction(ForeignKey))
    End Sub
End Class
End Namespace
