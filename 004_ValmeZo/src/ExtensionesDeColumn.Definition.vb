Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Partial Public Module ExtensionesDeColumn

    ''' <summary>
    ''' True when the column says its type, so it can be created or altered without asking the
    ''' source for it.
    ''' </summary>
    <Extension()>
    Function HasDataType(column As IColumn) As Boolean
        Return Not String.IsNullOrWhiteSpace(column.ColumnDataType)
    End Function

    ''' <summary>
    ''' Definition of the column as CREATE TABLE and ALTER TABLE ADD/ALTER COLUMN write it:
    ''' [name] type [COLLATE collation] NULL|NOT NULL.
    ''' </summary>
    <Extension()>
    Function TypeNullableDefinition(column As IColumn) As String
        Dim parts As New List(Of String) From {$"[{column.Name.Replace("]", "]]")}]", column.ColumnDataType}
        If Not String.IsNullOrEmpty(column.CollationName) Then parts.Add($"COLLATE {column.CollationName}")
        parts.Add(column.NullNotNull)
        Return String.Join(" ", parts)
    End Function

    ''' <summary>
    ''' The nullability of the column as SQL writes it.
    ''' </summary>
    <Extension()>
    Function NullNotNull(column As IColumn) As String
        Return If(column.IsNotNull, "NOT NULL", "NULL")
    End Function

End Module
