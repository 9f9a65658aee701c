Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Partial Public Module ExtensionesDeJoin

    ''' <summary>
    ''' SQL that runs the join without reading any row, so that the database checks that both
    ''' tables, the columns and the condition exist and fit:
    ''' SELECT TOP 0 1 FROM table1 AS [alias1] INNER JOIN table2 AS [alias2] ON condition.
    ''' </summary>
    <Extension()>
    Public Function SqlCheck(join As IJoin) As String
        Return $"SELECT TOP 0 1 FROM {TableSource(join.Table1, join.TableAlias1)} AS {Bracket(join.TableAlias1)} {join.JoinClause}"
    End Function

    ''' <summary>
    ''' The join as it follows the first table in a FROM clause:
    ''' INNER JOIN table2 AS [alias2] ON condition. The condition is the predicate of the join or,
    ''' without one, its USING columns paired by position.
    ''' </summary>
    <Extension()>
    Public Function JoinClause(join As IJoin) As String
        Dim alias1 = Bracket(join.TableAlias1)
        Dim alias2 = Bracket(join.TableAlias2)
        Dim sb As New Text.StringBuilder
        sb.Append($"{JoinKeywords(join.JoinType)} {TableSource(join.Table2, join.TableAlias2)} AS {alias2}")
        If join.JoinType <> JoinType.Cross_Join Then
            If join.Predicate IsNot Nothing Then
                sb.Append($" ON {join.Predicate.SydadexSql}")
            Else
                Dim cols1 = join.UsingColumnsTable1.EmptyIfNull.ToList
                Dim cols2 = join.UsingColumnsTable2.EmptyIfNull.ToList
                Dim conditions = Enumerable.Range(0, Math.Min(cols1.Count, cols2.Count)).
                                 Select(Function(i) $"{alias1}.{Bracket(cols1(i))} = {alias2}.{Bracket(cols2(i))}").ToList
                sb.Append($" ON {If(conditions.Count = 0, "1 = 1", String.Join(" AND ", conditions))}")
            End If
        End If
        Return sb.ToString
    End Function

    Private Function JoinKeywords(type As JoinType) As String
        Select Case type
            Case JoinType.Left_Outer_Join : Return "LEFT OUTER JOIN"
            Case JoinType.Right_Outer_Join : Return "RIGHT OUTER JOIN"
            Case JoinType.Full_Outer_Join : Return "FULL OUTER JOIN"
            Case JoinType.Cross_Join : Return "CROSS JOIN"
            Case Else : Return "INNER JOIN"
        End Select
    End Function

    ''' <summary>
    ''' The table as it goes after FROM or JOIN: its name, or its subquery between parentheses.
    ''' </summary>
    <Extension()>
    Public Function TableSource(table As ITable, tableAlias As String) As String
        If table Is Nothing Then Throw New SydadexException(String.Format(Language.Literals.TableParameterNotFoundInTheCatalog, tableAlias))
        If table.Subquery IsNot Nothing Then Return $"({table.Subquery.ToSql})"
        Return table.TableName
    End Function

    Private Function Bracket(name As String) As String
        If String.IsNullOrEmpty(name) OrElse name.StartsWith("[") Then Return name
        Return $"[{name.Replace("]", "]]")}]"
    End Function

End Module
