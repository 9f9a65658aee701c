' Reads a table's columns, reporting any exception to the user in a message naming the table and
' returning Nothing instead; a null table also yields Nothing.
Imports ValmeZo.Logging
Imports ValmeZo.Constants
Imports ValmeZo.Language
Imports ValmeZo
Public Module ExtensionesDeTableInfo

    <System.Runtime.CompilerServices.Extension()>
    Public Function TryGetColumns(ByVal table As TableInfo) As IEnumerable(Of ColumnInfo)
        If table IsNot Nothing Then
            Try
                Return table.Columns
            Catch ex As Exception
                Common.UserInteraction.Box(String.Format(ItWasNotPossibleToObtainTheColumnListOfTableParameter, table.FullTableName), ex)
            End Try
        End If
        Return Nothing
    End Function
End Module
