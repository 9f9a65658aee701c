Imports Crono.Sql

''' <summary>
''' Cargador que importa datos de origen Tabla ODBC hacia una tabla SQL Server.
''' El uso de esta clase se suele hacer desde otro bulk padre <see cref="BulkOdbcDatabaseAction"/>.
''' </summary>
Public Class BulkOdbcTableAction
    Inherits EngineAction

    Public Property Dialect As SqlDialect = SqlDialect.SqlServer2000
    Public Property TargetConnection As IDataSource

    Private ReadOnly SourceConnection As IDataSource
    Private ReadOnly TargetTableName As String
    Friend ReadOnly SourceTableName As String

    Public Sub New(ByVal db As IBulkAction, ByVal sourceTableName As String, ByVal targetTableName As String)
        ' The source connection is taken from the parent once, at construction.
        Me.New(db, db.SourceConnection, sourceTableName, targetTableName)
    End Sub

    Private ReadOnly Property BulkAction As IBulkAction

    Public Sub New(ByVal db As IBulkAction, ByVal sourceConnection As IDataSource, ByVal sourceTableName As String, ByVal targetTableName As String)
        BulkAction = db
        Me.SourceConnection = sourceConnection
        Me.SourceTableName = sourceTableName
        Me.TargetTableName = targetTableName
    End Sub

    Public Overloads Overrides Sub Invoke(engine As EngineContext)

        ' With no TargetConnection, the load goes to the connection of the context passed in.
        Dim target = Me.TargetConnection.IfIsNull(engine.Connection)

        Dim params = target.QueriesToDictionary(Me.BulkAction.Parameters)

        ' Crear la tabla si no existe y corresponde limpiarla
        CleanTableAcion.Execute(Me.TargetTableName, Me.BulkAction.CleanMode, target, engine)

        If Me.BulkAction.SkipEmptyTables Then
            ' Replacements are applied only to the name used for counting rows; a SELECT is counted
            ' as a derived table (without its closing semicolon), with the parameters' values as the load reads it.
            Dim myTempTable = Me.SourceTableName.ApplyReplacements(engine)
            If myTempTable.IsValidSelect AndAlso Not params.IsNullOrEmpty Then myTempTable = myTempTable.CronoDeserialize(Of ICronoConsulta)().ApplyVariables(params, Dialect)
            Dim sourceRowCount = Me.SourceConnection.GetRowsCount(If(myTempTable.IsValidSelect, $"({myTempTable.TrimEnd.TrimEnd(";"c)}) t", myTempTable))
            If sourceRowCount = 0 Then
                Me.Logger.WriteLine(String.Format(Language.Literals.TheTableParameterBetweenQuotesNotHaveRecordsBulkIsOmited, Me.SourceTableName))
                Return
            End If
        End If

        ' Lector
        Using r = Me.SourceConnection.CreateDbConnection

            ' tallo de comando SQL
            Dim loadTableSql As String

            If Not Me.SourceTableName.IsValidSelect Then

                ' modo básico: todos los datos de la tabla origen
                loadTableSql = $"SELECT * FROM {Me.SourceTableName}"

            Else

                ' Select definido por el usuario
                If params.IsNullOrEmpty Then

                    ' consulta con variables de sistema
                    loadTableSql = Me.SourceTableName

                Else

                    ' antes de pasar el comando al command es necesario aplicar las variables
                    loadTableSql = Me.SourceTableName.CronoDeserialize(Of ICronoConsulta)().ApplyVariables(params, Dialect)

                    Me.Logger.WriteLine(loadTableSql.EnUnaLinea)

                End If
            End If

            Using myReader = r.CreateDbCommand(loadTableSql)

                myReader.CommandTimeout = BulkAction.CommandTimeout

                Using dr = myReader.ExecuteReader

                    If BulkAction.CreateIfNotExists Then
                        ' 4. crear la tabla si no existe
                        Dim cmd = New CreateTableIfNotExistsAction(target, dr, Me.TargetTableName.ToIdentifier)
                        engine.Execute(cmd)
                    End If


                    Dim bc As New System.Data.SqlClient.SqlBulkCopy(target.ActualConnectionString, System.Data.SqlClient.SqlBulkCopyOptions.Default)
                    ' Zero means no time limit for the copy; CommandTimeout only bounds the source
                    ' query.
                    bc.BulkCopyTimeout = 0
                    bc.DestinationTableName = Me.TargetTableName

                    bc.WriteToServer(dr)
                    ' Reads the rows actually copied from a non-public SqlBulkCopy field. If that
                    ' field is absent, GetField returns Nothing and this line throws.
                    RowCount = CLng(GetType(System.Data.SqlClient.SqlBulkCopy).GetField("_rowsCopied", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.GetField).GetValue(bc))
                    Me.Logger.WriteLine(String.Format(Language.Literals.PerformedBulkInsertonParameterParenthesesParameterReadRecords, Me.TargetTableName, Me.RowCount))

                End Using
            End Using
        End Using

    End Sub

    Public Overrides Function ToString() As String
        Return $"Bulk ODBC table ({Me.TargetTableName})"
    End Function

End Class
