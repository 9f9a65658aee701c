' Derives a table identifier for a row object and builds SQL text for that row. The identifier
' comes from the row type's DescriptionAttribute when present, otherwise from its type name. The
' insert, merge, select and delete methods each build their text with a separate builder class
' that is handed the row. PkProperties picks the row's properties marked with PrimaryKeyAttribute.
Imports System.Collections.Generic
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeIITableRow
    <Extension()>
    Public Function GetTableIdentifier(row As ITableRow) As IIdentifier
        If row.GetType().HasAttribute(Of DescriptionAttribute) Then
            ' The description text takes priority over the type name as the table name.
            Return row.GetType().GetDescription().ToIdentifier()
        Else
            ' Only the last dot-separated segment is kept, so "A.B" becomes "B"; a name without
            ' dots is used whole.
            Return row.GetType().Name.Split(".", StringSplitOptions.None).Last().ToIdentifier()
        End If
    End Function

    <Extension()>
    Public Function InsertSydadexSql(row As ITableRow) As String
        Return New InsertBuilder(row).SydadexSql
    End Function

    <Extension()>
    Public Function MergeSydadexSql(row As ITableRow) As String
        Return New MergeBuilder(row).SydadexSql
    End Function

    <Extension()>
    Public Function SelectSydadexSql(row As ITableRow) As String
        Return New SelectBuilder(row).SydadexSql
    End Function

    <Extension()>
    Public Function DeleteSydadexSql(row As ITableRow) As String
        Return New DeleteBuilder(row).SydadexSql
    End Function

    ''' <summary>Returns the properties (instancies of PropertyInfo) of the row that has the PrimaryKeyAttribute.</summary>
    <Extension()>
    Public Function PkProperties(row As ITableRow) As IEnumerable(Of PropertyInfo)
        Return row.GetType.GetAllProperties.Where(Function(prop) prop.HasAttribute(Of PrimaryKeyAttribute))
    End Function
End Module
