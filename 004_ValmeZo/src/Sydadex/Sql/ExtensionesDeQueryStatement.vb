Imports System.Runtime.CompilerServices
Imports ValmeZo

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Queries built over the rows of another query.
    ''' </summary>
    Public Module ExtensionesDeQueryStatement

        ''' <summary>
        ''' The SELECT giving one row per column of the query: its name, whether it has nulls,
        ''' whether its values are unique and how many distinct values it has (a null counting as
        ''' one value), as ExtensionesDeDataTable.Statistics gives them for a table already read.
        ''' The query must name its columns (no SELECT *).
        ''' </summary>
        <Extension>
        Public Function SelectStatisticsSql(query As IQueryStatement) As String
            Dim stm = TryCast(query?.Query, SelectStm)
            Dim cols = stm?.OutputColumns
            If cols Is Nothing OrElse cols.Count = 0 Then Throw New Global.Crono.Sql.SyntaxErrorException($"{ValmeZo.Language.Literals.ThereIsASyntaxError} SELECT *?", query?.Location)
            Dim src = stm.SydadexSql.Trim.TrimEnd(";"c)
            Dim rows = cols.Select(Function(c)
                                       Dim col = $"s.[{c.Replace("]", "]]")}]"
                                       Dim withNull = $"COUNT(DISTINCT {col}) + CASE WHEN COUNT(*) > COUNT({col}) THEN 1 ELSE 0 END"
                                       Return $"SELECT N'{c.Replace("'", "''")}' AS {StatisticsDataTableColumnNameField}, " &
                                              $"CAST(CASE WHEN COUNT(*) > COUNT({col}) THEN 1 ELSE 0 END AS bit) AS {StatisticsDataTableHasNullsField}, " &
                                              $"CAST(CASE WHEN {withNull} = COUNT(*) THEN 1 ELSE 0 END AS bit) AS {StatisticsDataTableContainsUniqueValuesField}, " &
                                              $"{withNull} AS {StatisticsDataTableDistinctValuesCountField} FROM ({src}) AS s"
                                   End Function)
            Return String.Join(vbCrLf & "UNION ALL" & vbCrLf, rows)
        End Function

    End Module

End Namespace
