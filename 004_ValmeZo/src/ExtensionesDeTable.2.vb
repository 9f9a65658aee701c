Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Partial Public Module ExtensionesDeTable

    ''' <summary>
    ''' True when the column is part of the primary key of its table.
    ''' </summary>
    <Extension()>
    Function IsPk(column As ITableColumn) As Boolean
        Return (column.Table?.PkColumns).EmptyIfNull.Any(Function(pk) pk.EsEquivalente(column.Name))
    End Function

    ''' <summary>
    ''' The column as the trees of tables show it: Name (type).
    ''' </summary>
    <Extension()>
    Function GetNameWithDataType(column As ITableColumn) As String
        If String.IsNullOrEmpty(column.DataType) Then Return column.Name
        Return $"{column.Name} ({column.DataType})"
    End Function

    ''' <summary>
    ''' Names of the columns of the table, in their order.
    ''' </summary>
    <Extension()>
    Function ColumnNames(table As ITable) As IEnumerable(Of String)
        Return table.TableColumns.EmptyIfNull.Select(Function(c) c.Name).ToList
    End Function

End Module
