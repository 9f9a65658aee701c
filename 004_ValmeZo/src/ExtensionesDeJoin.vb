Imports Sydadex.Sql

''' <summary>Contains the JoinVerification extension method for the SQL.IJoin.</summary>
Public Module ExtensionesDeJoin
#Region "SydadexSQL"

    ''' <summary>Verifies if the execution of the specified join is possible or not; if not, it provides the error message.</summary>
    <Runtime.CompilerServices.Extension()>
    Public Function Check(join As IJoin, ds As IDataSource) As JoinVerification
        ' Without a data source nothing runs, and the result is a Warning with no elapsed
        ' time.
        If ds IsNot Nothing Then
            ' The start time is taken before SqlCheck and FreeSqlToSydadexSql run, so the
            ' reported seconds include building the query as well as executing it.
            Dim dtInicio As Date = Date.Now()
            Dim query As String = join.SqlCheck().FreeSqlToSydadexSql
            Try
                ' Any exception from the execution is caught and returned as an Error result
                ' carrying the exception message.
                ds.ExecuteNonQuery(New SydadexSqlExecutionRequest(query, Nothing) With {.Name = Language.Literals.CheckJoin})
                Return New JoinVerification(String.Empty,
                                            ExecutionResultType.Correct,
                                            Date.Now().Subtract(dtInicio).TotalSeconds)
            Catch ex As Exception
                Return New JoinVerification(ex.Message,
                                            ExecutionResultType.Error,
                                            Date.Now().Subtract(dtInicio).TotalSeconds)
            End Try
        Else
            Return New JoinVerification(Language.Literals.ConnectionNotSpecified,
                                        ExecutionResultType.Warning,
                                        Nothing)
        End If
    End Function

#End Region

    ''' <summary>Returns a string containing the SydadexSQL code (with SydadexSql reserved words) to build the join's Predicate or, if it hasn't
    ''' a value for the Predicate, it returns the code to build the predicate with the USING statement.</summary>
    <Runtime.CompilerServices.Extension()>
    Public Function SydadexSqlGenerated(join As IJoin) As String
        Dim sb As New System.Text.StringBuilder

        ' Si el alias del primer ITable es igual al nombre de la tabla entonces omitir el alias; sino indicarlo.
        If join.TableAlias1.EsEquivalente(join.Table1()?.TableName.DividePorPuntosConsiderandoCorchetes.Last) Then
            sb.Append(join.TableAlias1)
        Else
            sb.Append($"{join.Table1()?.TableName} {join.TableAlias1}")
        End If
        ' The JoinType enum name, passed through SepararPorMayuscula and upper-cased, becomes
        ' the join keyword.
        sb.Append($" {join.JoinType.ToString.SepararPorMayuscula.ToUpper()} ")
        If join.TableAlias2.EsEquivalente(join.Table2()?.TableName.DividePorPuntosConsiderandoCorchetes.Last) Then
            sb.Append(join.TableAlias2)
        Else
            sb.Append($"{join.Table2()?.TableName} {join.TableAlias2}")
        End If

        ' A Predicate takes precedence, and the USING columns are then ignored.
        If join.Predicate IsNot Nothing Then
            sb.Append($" ON {join.Predicate.SydadexSql()}")
        Else
            ' Debe haber igual número de UsingColumnsTable1 q de 2
            sb.Append(" USING (")
            ' The loop runs over UsingColumnsTable1. ElementAt throws if UsingColumnsTable2 is
            ' shorter, and extra columns in UsingColumnsTable2 are silently left out.
            For i As Integer = 0 To join.UsingColumnsTable1.Count - 1
                Dim t1_column As String = join.UsingColumnsTable1.ElementAt(i)
                Dim t2_column As String = join.UsingColumnsTable2.ElementAt(i)
                If i > 0 Then
                    sb.Append(", ")
                End If
                ' Matching names are written once. Differing names are written as a pair, e.g.
                ' "Id IdCliente".
                If t1_column.EsEquivalente(t2_column) Then
                    sb.Append(t1_column)
                Else
                    sb.Append($"{t1_column} {t2_column}")
                End If
            Next
            sb.Append(")")
        End If

        Return sb.ToString()
    End Function

    '''<summary>Returns True if the Table2's Pk fields are in the Join relationship; in other case, returns False.</summary>
    <Runtime.CompilerServices.Extension()>
    Public Function Table2FieldsArePk(join As IJoin) As Boolean
        ' Null collections count as empty, so a Table2 without PK columns always returns
        ' False.
        Dim pkColumns As IEnumerable(Of String) = join.Table2.PkColumns.EmptyIfNull()
        Dim usingColumnsTable2 As IEnumerable(Of String) = join.UsingColumnsTable2.EmptyIfNull()

        ' Column order does not matter, but every PK column must appear among the using
        ' columns with equal counts. Contains uses the default string comparison, which is
        ' case-sensitive.
        Return pkColumns.Count > 0 AndAlso
            pkColumns.Count = usingColumnsTable2.Count AndAlso
            pkColumns.All(Function(field) usingColumnsTable2.Contains(field))
    End Function

    ''' <summary>Returns a string containing the needed code to execute to create the specified foreign key.</summary>
    ''' <param name="join">The join that specifies the foreign key to create.</param>
    ''' <param name="onDeleteAction">specifies if you want to add an OnDeleteAction.</param>
    ''' <remarks>
    ''' The code has the following structure:
    ''' <para>
    ''' ALTER TABLE <see cref="IJoin.Table1"></see>
    ''' ADD CONSTRAINT FOREIGN KEY (<see cref="IJoin.UsingColumnsTable1"></see>)
    ''' REFERENCES Table2(Table2.<see cref="IJoin.UsingColumnsTable2"></see>)
    ''' [ON DELETE <see cref="JoinDeleteAction"></see>]
    ''' </para>
    ''' </remarks>
    <Runtime.CompilerServices.Extension()>
    Public Function CreateForeignKeyCode(join As IJoin, onDeleteAction As String) As String
        Dim sbSql As New List(Of String)

        sbSql.Add($"ALTER TABLE {join.Table1().TableName}")
        sbSql.Add($"ADD CONSTRAINT FOREIGN KEY ({join.UsingColumnsTable1.JoinComma})")
        sbSql.Add($"REFERENCES {join.Table2().TableName}({join.UsingColumnsTable2.JoinComma})")
        ' The ON DELETE clause is added only for a non-empty action.
        If onDeleteAction.IsNotNullOrEmpty Then
            sbSql.Add($"ON DELETE {onDeleteAction}")
        End If

        ' The parts are joined with single spaces into one statement. The constraint gets no
        ' name.
        Return sbSql.Join(" ")
    End Function

End Module
