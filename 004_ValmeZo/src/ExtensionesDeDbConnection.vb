Imports System.IO.Compression
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Module ExtensionesDeDbConnection
    ''' <summary>
    ''' Crea y activa un comando SQL para lanzarlo en esta conexión
    ''' </summary>
    ''' <param name="dbConnection">Conexión</param>
    ''' <param name="sql">Comando SQL a ejecutar</param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function CreateDbCommand(dbConnection As Data.Common.DbConnection, sql As String) As Data.Common.DbCommand
        Dim dbCommand = dbConnection.CreateCommand
        dbCommand.Connection = dbConnection
        ' Leading semicolons are stripped from the SQL text.
        dbCommand.CommandText = sql.TrimStart(";"c)
        ' A timeout of 0 means no time limit in ADO.NET, so the provider never cuts off long
        ' commands.
        dbCommand.CommandTimeout = 0
        Return dbCommand
    End Function
    ''' <summary>
    ''' Ejecuta una operación que no devuelve una tabla de datos y cierra y libera la conexión
    ''' </summary>
    ''' <param name="conn"></param>
    ''' <param name="req">Petición a ejecutar</param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Friend Function ExecuteNonQuery(conn As System.Data.Common.DbConnection,
                                    req As CronoSqlExecutionRequest) As Integer?
        ' The passed connection is disposed when this returns or throws, so the caller cannot
        ' reuse it.
        Using conn 'La conexión se cierra y libera al final
            ' An empty or missing item list throws NotImplementedException.
            If Not req.Items.IsNullOrEmpty Then
                Dim suma As Integer? = Nothing
                For Each r In req.Items
                    Dim rcount = conn.ExecuteNonQuery(r)
                    ' The sum stays Nothing until some item reports a count; after that, missing
                    ' counts add zero. Example: Nothing, 3, 2 gives 5.
                    If rcount IsNot Nothing Then suma = suma.ZeroIfNull + rcount
                Next
                Return suma
            Else
                Throw New NotImplementedException
            End If
        End Using
    End Function

    <Runtime.CompilerServices.Extension>
    Friend Function ZeroIfNull(i As Integer?) As Integer
        Return If(i Is Nothing, 0, i)
    End Function

    ''' <summary>
    ''' Ejecuta una petición sql y devuelve su resulado en un DataTable (resulset).
    ''' Cierra la conexión en cuanto termina la petición
    ''' </summary>
    ''' <param name="conn">Conexión</param>
    ''' <returns>DataTable con el resultado de la última petición</returns>
    <Runtime.CompilerServices.Extension>
    Public Function ExecuteQuery(conn As System.Data.Common.DbConnection,
                                req As CronoSqlExecutionRequest) As Data.DataTable
        Using conn 'La conexión se libera al final
            ' Every item except the last runs as a non-query on the same connection; only the last
            ' item's rows are returned.
            For Each q In req.Items.AllButLast
                conn.ExecuteNonQuery(q)
            Next
            Return conn.ExecuteQuery(req.Items.Last)
        End Using
    End Function
    ''' <summary>
    ''' Ejecuta una operación que no devuelve una tabla de datos. La conexión se deja abierta para nuevas ejecuciones.
    ''' </summary>
    ''' <param name="dbConnection"></param>
    ''' <param name="sql">Petición sql a ejecutar</param>
    <Runtime.CompilerServices.Extension>
    Private Function ExecuteNonQuery(dbConnection As System.Data.Common.DbConnection,
                                     sql As SqlExecutionRequest) As Integer?
        ' StartDate is set before the command is created, so the timing includes command setup.
        sql.StartDate = Date.Now
        Using cmd = dbConnection.CreateDbCommand(sql.Sql)
            Try
                sql.Command = cmd
                Dim count = cmd.ExecuteNonQuery
                ' Providers return -1 when no affected-row count applies, as for SELECT.
                ' RecordsAffected then keeps its previous value.
                If count >= 0 Then sql.RecordsAffected = count
                Return sql.RecordsAffected
            Catch ex As Exception
                ' The error is recorded on the request and rethrown with its original stack.
                sql.Exception = ex
                Throw
            Finally
                ' The command is visible on the request only while it runs. Finally clears it and
                ' stamps EndDate even on failure.
                sql.Command = Nothing
                sql.EndDate = Date.Now
            End Try
        End Using
    End Function

    ''' <summary>
    ''' Ejecuta un comando que devuelve una tabla de datos (ExecuteReader) y almacena el resultado en un DataTable.
    ''' </summary>
    ''' <param name="dbConnection">Conexión donde se desea ejecutar la consulta</param>
    ''' <param name="req">Petición sql a ejecutar</param>
    ''' <returns>DataTable con el resultado de la consulta sql</returns>
    <Runtime.CompilerServices.Extension>
    Friend Function ExecuteQuery(dbConnection As System.Data.Common.DbConnection,
                               req As SqlExecutionRequest) As Data.DataTable
        Dim sql = req.Sql
        Dim maxRows = req.SydadexSql.MaxRows
        Dim r As New Data.DataTable("result") 'El nombre no se usa en ningún sitio pero en XML saca <NewDataSet> si es vacío
        Try
            req.StartDate = Date.Now
            Using cmd = dbConnection.CreateDbCommand(sql)
                req.Command = cmd
                Using reader = cmd.ExecuteReader()
                    Dim schema = reader.GetSchemaTable
                    ' The provider schema is kept under the key TableSchema for later consumers of
                    ' the table.
                    r.ExtendedProperties.Add("TableSchema", schema)

                    'Con nombres de columnas duplicados (por ejemplo con Postgres) hay que crear primero las columnas y cargar los datos después
                    If maxRows Is Nothing Then
                        r.AssignDataSet()
                        r.DataSet.Load(reader, System.Data.LoadOption.PreserveChanges, r)
                        ' Load can leave columns read-only; they are reopened so callers can edit
                        ' rows.
                        For Each x In r.Columns
                            CType(x, Data.DataColumn).ReadOnly = False
                        Next
                    Else
                        '2023-06-13. Si la consulta tiene una restricción TOP, LIMIT, etc. el bucle termina en cuanto
                        '            se alcanza maxRows o el reader no devuelve más registros
                        schema.Columns("ColumnName").ReadOnly = False
                        For Each row In schema.DataRows
                            Dim name As String = row.GetItem(Of String)("ColumnName")
                            If name.IsNullOrEmpty OrElse r.DataColumns.Any(Function(c) c.ColumnName = name) Then
                                ' Unnamed or repeated columns get 1-based ordinal names: the third column
                                ' becomes column_3.
                                name = $"column_{schema.Rows.IndexOf(row) + 1}"
                                row("ColumnName") = name
                            End If
                            '2023-06-01. Cuando hay un join externo los tipos de campos se convierten en object porque
                            '            pueden ser nulos. Por ejemplo, vcamposfiltrofecha.id
                            Dim dataType = row.GetItem(Of Type)("DataType").IfIsNull(GetType(Object))
                            r.Columns.Add(name, dataType).ReadOnly = False
                        Next
                        ' ColumnName is writable only during the renaming loop above, then
                        ' restored.
                        schema.Columns("ColumnName").ReadOnly = True

                        'Asignación manual del reader al dataTable
                        '2023-011-16. Cuando la columna es rowversion se carga en la tabla como un array de bytes y hay que pasarlo en ese caso a long que es el tipo que tiene en T-SQL.
                        Dim rowversion = r.DataColumns.Where(Function(col) col.IsRowVersion).FirstOrDefault
                        Dim ordinal_rowverion As Integer = 0
                        If rowversion IsNot Nothing Then
                            rowversion.DataType = GetType(Long)
                            ordinal_rowverion = rowversion.Table.Columns.IndexOf(rowversion)
                        End If
                        ' A maxRows of 0 yields a table with columns but no rows.
                        Do While r.Rows.Count <> maxRows And reader.Read()
                            Dim fila(reader.FieldCount - 1) As Object
                            reader.GetValues(fila)
                            '2023-01-16. Cuando la columna es rowversion siempre viene como array de bytes y hay que pasarlo en ese caso a long que es el tipo que tiene en T-SQL.
                            If rowversion IsNot Nothing AndAlso TypeOf fila(ordinal_rowverion) Is Byte() Then fila(ordinal_rowverion) = CType(fila(ordinal_rowverion), Byte()).ToLong
                            ' False leaves loaded rows in the Added state, without AcceptChanges.
                            r.LoadDataRow(fila, False)
                        Loop
                    End If
                End Using
            End Using
            ' For queries, RecordsAffected holds the number of rows loaded. When maxRows stops the
            ' read, this can be less than the full result.
            req.RecordsAffected = r.Rows.Count
        Catch ex As Exception
            req.Exception = ex
            Throw
        Finally
            req.Command = Nothing
            req.EndDate = Date.Now
        End Try
        Return r
    End Function

End Module
