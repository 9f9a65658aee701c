Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    Public Module ExtensionesDeSqlDialect

        ''' <summary>
        ''' TOP n PERCENT es T-SQL: lo admiten los dialectos de SQL Server, no el SQL estándar.
        ''' </summary>
        <Extension>
        Public Function AllowTopPercent(dialect As SqlDialect) As Boolean
            Select Case dialect
                Case SqlDialect.Anything, SqlDialect.NotDefined, SqlDialect.SqlServer2000
                    Return True
                Case Else
                    Return False
            End Select
        End Function

    End Module

End Namespace
