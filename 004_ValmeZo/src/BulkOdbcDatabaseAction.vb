Imports Crono.Sql

<SDL("BULK ODBC"), Category("Bulk")> _
Public Class BulkOdbcDatabaseAction
    Inherits EngineAction
    Implements IBulkAction

    ''' <summary>
    ''' Requerido. Cadena de conexión ODBC de la que se tomarán las tablas de reforzado.
    ''' </summary>
    Public Property ConnectionString As String

    ''' <summary>
    ''' Lugar donde se insertarán los datos de las tablas leídas de la conexión ODBC.
    ''' </summary>
    Public Property TargetConnection As IDataSource

    Public Property Dialect As SqlDialect = SqlDialect.SqlServer2000

    Public Property TargetSchema As String = "odbc"

    ''' <summary>
    ''' Applies to the source read command. The bulk copy into the target has no timeout.
    ''' </summary>
    Public Property CommandTimeout As Integer = 30 Implements IBulkAction.CommandTimeout

    Public Property SkipEmptyTables As Boolean = False Implements IBulkAction.SkipEmptyTables

    Public Property CleanMode As CleanTableMode = CleanTableMode.None Implements IBulkAction.CleanMode
    Public Property CreateIfNotExists As Boolean = True Implements IBulkAction.CreateIfNotExists
    Public Property Tables As IEnumerable(Of String)

    ''' <summary>
    ''' Define si se ejecuta en paralelo o en modo bloqueante. 
    ''' La ejecución en paralelo es más rpaida, pero también más dificil de rastrear en caso de error.
    ''' </summary>
    Public Property ParallelExecution As Boolean = False

    Public Overloads Overrides Sub Invoke(engine As EngineContext)

        ' A missing list stops the step. An empty list still creates the schema but loads nothing.
        If Tables Is Nothing Then Throw New CronoException(Language.Literals.TablesToLoadNotSpecified)

        ' The schema goes to TargetConnection, or to the engine connection when none is set.
        ' Children get the same TargetConnection, so schema and tables end up on one database.
        Me.TargetConnection.IfIsNull(engine.Connection).CreateSchemaIfNotExist(Me.TargetSchema, engine) ' 1. creando el schema 

        ' 2. se recorren todas las tablas
        If Me.ParallelExecution Then
            Me.Logger.WriteLine("Inicia la ejecución en paralelo de # bulks.".ReplaceNumeral(Me.SubActions.Count))
            ' Each parallel child gets a fresh context carrying only the engine connection, none
            ' of its other state, and runs through its own Execute rather than engine.Execute.
            Parallel.ForEach(Me.SubActions, Sub(t) t.Execute(New EngineContext With {.Connection = engine.Connection}))
            Me.Logger.WriteLine("Finaliza la ejecución en paralelo.")
        Else
            For Each t In Me.SubActions
                engine.Execute(t)
            Next
        End If

    End Sub

#Region " IBulkAction Members "

    Public Property Parameters As IEnumerable(Of ISydadexConsulta) Implements IBulkAction.Parameters

    ''' <summary>
    ''' Devuelve la base de datos configurada
    ''' </summary>
    Public ReadOnly Property SourceConnection As IDataSource Implements IBulkAction.SourceConnection
        Get
            ' Builds a new DatasourceGeneric on every read, using the ConnectionString as it is at
            ' that moment.
            Dim result As New Sql.DatasourceGeneric
            result.ConnectionString = Me.ConnectionString
            Return result
        End Get
    End Property

#End Region

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)

        For Each t In Me.Tables

            Dim tableName As String

            If IsValidSelect(t) Then
                tableName = ParseSingleSelect(t, Nothing).FirstTableAliasName
            Else
                tableName = DividePorPuntosConsiderandoCorchetes(t).Last
            End If

            Dim sanitizedTable = tableName.EncorchetaSiToca
            ' The schema is used as given and is not bracketed; only the table part is.
            Dim targetName = $"{Me.TargetSchema}.{sanitizedTable}"

            ' Dialect and TargetConnection are copied when the child is created, so later changes
            ' on the parent don't reach existing children.
            Dim r As New BulkOdbcTableAction(Me, t, targetName) With {
                .Dialect = Me.Dialect,
                .TargetConnection = Me.TargetConnection
            }
            Yield r
        Next

    End Function
End Class
