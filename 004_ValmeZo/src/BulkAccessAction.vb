' Loads every table of an Access file into a SQL Server schema over ODBC. SourceConnection builds
' an ODBC connection string from Driver and AccessFile, and Tables lists the tables through that
' connection. CreateActions makes one BulkOdbcTableAction per table, each aimed at TargetSchema.
' Invoke first makes sure the schema exists on the engine's connection and then has the engine run
' each table action.
Imports Sydadex.Sql

<SDL("BULK ACCESS"), Sql.Category("Bulk")>
Public Class BulkAccessAction
    Inherits EngineAction
    Implements IBulkAction

    Public Property CleanMode As CleanTableMode = CleanTableMode.None Implements IBulkAction.CleanMode
    Public Property CreateIfNotExists As Boolean = True Implements IBulkAction.CreateIfNotExists
    ''' <summary>
    ''' Driver to use for ODBC connection. Example: "{Microsoft Access Driver (*.mdb, *.accdb)}" o "{SQL Server}"
    ''' </summary>
    Public Property Driver As String = "{Microsoft Access Driver (*.mdb, *.accdb)}"

    ''' <summary>
    ''' Archivo de access almacenado
    ''' </summary>
    Public Property AccessFile As IO.FileInfo
    ''' <summary>
    ''' Schema de SQLServer donde se volcará esta base de datos
    ''' </summary>
    Public Property TargetSchema As String = "access"
    Public Property CommandTimeout As Integer = 30 Implements IBulkAction.CommandTimeout

    Public Property ExcludeTables As New List(Of String)

    Public Property SkipEmptyTables As Boolean Implements IBulkAction.SkipEmptyTables

    Public Overrides Sub Invoke(engine As EngineContext)
        ' The schema must exist before any table action runs, because every target name is
        ' qualified with it.
        engine.Connection.CreateSchemaIfNotExist(TargetSchema, engine)

        For Each a In SubActions()
            engine.Execute(a)
        Next
    End Sub

    Public Property Parameters As IEnumerable(Of ISydadexConsulta) Implements IBulkAction.Parameters

    Public ReadOnly Property SourceConnection As IDataSource Implements IBulkAction.SourceConnection
        Get
            ' A new connection is built on each read, and AccessFile must be set or FullName
            ' fails.
            Dim s As String = $"Driver={Driver};Dbq={AccessFile.FullName};"
            Return New DatasourceGeneric With {.ConnectionString = s}
        End Get
    End Property

    Public Function Tables() As IEnumerable(Of String)
        Dim lst = SourceConnection.ExcelTables()

        Return lst.Select(Function(t) t.FullName).ToList
    End Function
    Public Overrides Function ToString() As String
        Return "BULK ACCES " & AccessFile.FullName
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        For Each table In Tables()
            ' With the default TargetSchema "access", each target is "access." followed by the
            ' table name as returned by Encorcheta.
            Dim tgt = $"{TargetSchema}.{table.Encorcheta}"
            Dim tableAction = New BulkOdbcTableAction(Me, table, tgt)
            Yield tableAction
        Next
    End Function
End Class
