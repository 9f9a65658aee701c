Imports Crono.Sql

<SDL("BULK SQL SERVER"), Category("Bulk")> _
Public Class BulkSqlServerDatabaseAction
    Inherits EngineAction
    Implements IBulkAction

    Public Property CleanMode As CleanTableMode = CleanTableMode.None Implements IBulkAction.CleanMode
    Public Property DataSource As DatasourceSqlServer

    ''' <summary>
    ''' Opcional. Permite especificar un sintaxis SQL diferente de la actual. Oracle o SQL no tienen el mismo SQL que DB2 o Firebird.
    ''' </summary>
    Public Property Dialect As SqlDialect = SqlDialect.SqlServer2000

    Public Property CommandTimeout As Integer = 30 Implements IBulkAction.CommandTimeout

    ''' <summary>
    ''' Opcional. El nombre de esquema SQL Server donde se crearán las tablas.
    ''' </summary>
    ''' <value>nombre de esquema SQL Server o Firebird compatible</value>
    Public Property TargetSchema As String = "sql"

    ''' <summary>
    ''' Opcional. Si este indicador está activo (TRUE), no crea y se salta tablas sin registros.
    ''' </summary>
    Public Property SkipEmptyTables As Boolean = False Implements IBulkAction.SkipEmptyTables
    Public Property CreateIfNotExists As Boolean = True Implements IBulkAction.CreateIfNotExists

    Public Property Tables As IEnumerable(Of String)

    ''' <summary>
    ''' Define si se ejecuta en paralelo o en modo bloqueante. 
    ''' La ejecución en paralelo es más rpaida, pero también más dificil de rastrear en caso de error.
    ''' </summary>
    Public Property ParallelExecution As Boolean = False

    ''' <summary>
    ''' Schema is created on the engine connection before any child runs. Children built here get no
    ''' TargetConnection, so they fall back to that same engine connection.
    ''' </summary>
    Public Overloads Overrides Sub Invoke(engine As EngineContext)

        ' A missing list stops the step. An empty list still creates the schema but loads nothing.
        If Tables Is Nothing Then Throw New CronoException(Language.Literals.TablesToLoadNotSpecified)

        ' 1. creando el schema
        engine.Connection.CreateSchemaIfNotExist(Me.TargetSchema, engine)

        If Me.ParallelExecution Then
            Me.Logger.WriteLine("Inicia la ejecución en paralelo de # bulks.".ReplaceNumeral(Me.SubActions.Count))
            ' 2. se recorren todas las tablas
            Me.SubActions.ExecuteParallel(engine)
            Me.Logger.WriteLine("Finaliza la ejecución en paralelo.")
        Else
            ' 2. se recorren todas las tablas
            Me.SubActions.Execute(engine)
        End If

    End Sub

#Region " IBulkAction Members "

    Public Property Parameters As IEnumerable(Of ISydadexConsulta) Implements IBulkAction.Parameters

    ''' <summary>
    ''' Each child table action reads this in its constructor.
    ''' </summary>
    Public ReadOnly Property SourceConnection As IDataSource Implements IBulkAction.SourceConnection
        Get
            Return Me.DataSource
        End Get
    End Property

#End Region

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)

        For Each t In Me.Tables

            Dim tableName As String

            If IsValidSelect(t) Then
                ' Each entry is either a SELECT or a possibly dotted table name. For a plain name
                ' only the last segment is kept, splitting around brackets: "[dbo].[My.Table]"
                ' gives "[My.Table]", so the target is "sql.[My.Table]" with the default schema.
                tableName = ParseSingleSelect(t, Nothing).FirstTableAliasName
            Else
                tableName = DividePorPuntosConsiderandoCorchetes(t).Last
            End If

            Dim sanitizedTable = tableName.EncorchetaSiToca
            Dim targetName = $"{Me.TargetSchema}.{sanitizedTable}"

            ' The entry goes to the child unchanged; the child decides whether to run it as a
            ' query or wrap it in SELECT *.
            Yield New BulkOdbcTableAction(Me, t, targetName)
        Next

    End Function
End Class
