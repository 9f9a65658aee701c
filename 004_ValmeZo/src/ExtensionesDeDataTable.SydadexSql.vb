Imports System.Runtime.CompilerServices

Partial Public Module ExtensionesDeDataTable

    ''' <summary>
    ''' The extended property under which a query's result keeps the SydadexSql it was read with.
    ''' </summary>
    Friend Const SydadexSqlProperty As String = "SydadexSql"

    ''' <summary>
    ''' The SydadexSql the table was read with; Nothing for a table that no query gave.
    ''' </summary>
    <Extension>
    Public Function SydadexSql(dt As DataTable) As String
        Return TryCast(dt?.ExtendedProperties(SydadexSqlProperty), String)
    End Function

End Module
