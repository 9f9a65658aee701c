Imports System.Runtime.CompilerServices
Namespace Global.Sydadex.Sql
    ''' <summary>Names derived from a table's name.</summary>
    Public Module ExtensionesDeIIdentifier

        ''' <summary>The business key constraint of the table: BK_table (as CREATE TABLE writes it).</summary>
        <Extension>
        Public Function TableBusinessKeyName(table As IIdentifier) As String
            Return "BK_" & table.Name
        End Function

        ''' <summary>
        ''' The procedure that loads the table: [schema].[Load_table], the name a CREATE PROCEDURE
        ''' written without a name takes from the table its load writes.
        ''' </summary>
        <Extension>
        Public Function DefaultLoadProcedureName(table As IIdentifier) As String
            Return New Identifier({If(table.Schema, "dbo"), "Load_" & table.Name}).FullName
        End Function

        ''' <summary>The index a column gets by default: IX_table_column.</summary>
        <Extension>
        Public Function DefaultIndexName(table As IIdentifier, columnName As String) As String
            Return $"IX_{table.Name}_{Identifier.Unbracket(columnName)}"
        End Function
    End Module
End Namespace
