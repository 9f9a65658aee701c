' Builds a cube's target database in three steps: create the database, create the schema, then
' create one table per atomic query. The step actions are made once in the constructors and are
' also returned by CreateActions. For a Sydadex server source, each table action reads the query's
' rows and then bulk-copies them. For any other source, a bulk-insert action is built when the
' action runs.
Imports Sydadex.Sql

Public Class CreateCubeDataBaseAction
    Inherits EngineAction


    Private ReadOnly DataBaseAction As CreateIfNotExistsAction
    Private ReadOnly SchemaAction As CreateIfNotExistsAction
    Private ReadOnly TablesAction As CreateCubeDataBaseTablesAction

    Private ReadOnly Cube As Cube

    Public Sub New(cube As Cube)

        Me.Cube = cube

        ' DirectCast throws InvalidCastException if the cube's connection is not a
        ' DatasourceSqlServer, so this action cannot even be constructed for other connection
        ' types.
        Dim cnxsqlserver = DirectCast(cube.Connection, DatasourceSqlServer)

        Me.DataBaseAction = New CreateIfNotExistsAction(DataBaseObjectTypes.DataBase, cnxsqlserver.DatabaseName)

        Me.SchemaAction = New CreateIfNotExistsAction(DataBaseObjectTypes.Schema, cube.DataBaseSchema)

        Me.TablesAction = New CreateCubeDataBaseTablesAction(cube)

    End Sub


    Public Overrides Sub Invoke(engine As EngineContext)

        Try

            ' Order matters: the schema needs the database, and the tables need the schema.
            engine.Execute(DataBaseAction)
            engine.Execute(SchemaAction)

            engine.Execute(TablesAction)
            Logger.WriteLine(Language.Literals.TheCubeHasBeenGeneratedCorrectly)
        Catch ex As Exception
            Logger.WriteLine(Language.Literals.ErrorOccurredDuringCubeCreation)
            Logger.WriteLine(ex.Message)
            ' After logging, the exception is rethrown unchanged, so the caller still sees the
            ' failure.
            Throw
        End Try

    End Sub

    Public Overrides Function ToString() As String
        Return Language.Literals.CubeGeneration
    End Function

    ''' <summary>
    ''' Yields the same three instances that Invoke executes, in the same order.
    ''' </summary>
    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)

        Yield DataBaseAction
        Yield SchemaAction
        Yield TablesAction

    End Function

End Class

'esto es para leer y generar un atomo
Public Class CreateCubeDataBaseTableAction
    Inherits EngineAction

    Private ReadOnly Cube As Cube
    Private ReadOnly AtomicQuery As IAtomicQuery
    Private ReadDataAction As GetSelectDataAction
    Private BulkDataAction As BulkDataTableAction


    Public Sub New(cube As Cube, aq As IAtomicQuery)

        Me.Cube = cube
        Me.AtomicQuery = aq

        ' For sources that are not Sydadex servers, ReadDataAction and BulkDataAction stay
        ' Nothing, and LocalBulkAction builds the work at run time.
        If Cube.IsSydadexServerSource Then

            'Leer de un origen SQL: se lee la tabla y se escribe con bulk copy

            ReadDataAction = New GetSelectDataAction(Cube.SourceCatalog,
                                            aq.SydadexSql,
                                            String.Format(Language.Literals.ObtainDataParameterBetweenParentheses, aq.Name))


            ' The target is the cube schema and the query name joined by a dot. CleanMode Drop
            ' applies to an existing table.
            BulkDataAction = New BulkDataTableAction() With {.TargetTable = $"{cube.DataBaseSchema.EncorchetaSiToca}.{AtomicQuery.Name.EncorchetaSiToca}".ToIdentifier,
                                                                                     .Connection = cube.Connection,
                                                                                     .CleanMode = CleanTableMode.Drop}

        End If

    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)

        Dim action As EngineAction

        If Cube.IsSydadexServerSource Then

            ' The read runs directly, not through engine.Execute, and it must finish before its
            ' Data is handed to the bulk action.
            ReadDataAction.Execute(engine)
            BulkDataAction.Data = ReadDataAction.Data
            action = BulkDataAction

        Else

            ' es datasoure: leer e inserta con los comandos de cada origen
            action = LocalBulkAction(engine)

        End If

        engine.Execute(action)

    End Sub

    Private Function LocalBulkAction(jobEngine As EngineContext) As EngineAction

        ' The query is transpiled again on every Invoke, so each run uses the catalog's current
        ' state.
        Dim q As ISydadexConsulta = Cube.SourceCatalog.TranspileSingle(AtomicQuery.SydadexSql).ToSydadexConsulta

        ' Unlike the server path, this writes to the job engine's connection rather than to
        ' cube.Connection. Drop and create flags make the table be rebuilt on each run.
        Return New BulkInsertTableAction With {.TargetTable = $"{Cube.DataBaseSchema.EncorchetaSiToca}.{AtomicQuery.Name.EncorchetaSiToca}".ToIdentifier,
                                                       .Data = q,
                                                       .Connection = jobEngine.Connection,
                                                       .Source = Cube.SourceCatalog.DataSource,
                                                       .DropIfExists = True,
                                                       .CreateIfNotExists = True}

    End Function

    Public Overrides Function ToString() As String
        Return AtomicQuery.Name
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)

        ' For other sources this yields nothing, because their insert action exists only while
        ' Invoke runs.
        If Cube.IsSydadexServerSource Then
            Yield ReadDataAction
            Yield BulkDataAction
        End If

    End Function

End Class


Public Class CreateCubeDataBaseTablesAction
    Inherits EngineAction

    Private ReadOnly Actions As IEnumerable(Of EngineAction)

    Public Sub New(cube As Cube)

        ' Every table action is built here once, so Invoke and CreateActions work on the same
        ' instances.
        Me.Actions = cube.AtomicQueries.Select(Function(q) New CreateCubeDataBaseTableAction(cube, q)).ToList
        'La lista se materializa para que las tablas se creen en el mismo orden que en el modelo

    End Sub

    Public Overrides Sub Invoke(engine As EngineContext)

        For Each act In Actions

            engine.Execute(act)

        Next

        ' Reached only if every table action returned without throwing.
        Me.Logger.WriteLine(Language.Literals.AllTablesHaveBeenGeneratedCorrectly)

    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of EngineAction)
        Return Actions
    End Function

    Public Overrides Function ToString() As String
        Return Language.Literals.CreateTables
    End Function

End Class
