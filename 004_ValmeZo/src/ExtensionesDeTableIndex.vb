' Looks up the single-column index on a field and builds the engine action that drops an index. An
' index that carries a constraint is dropped as a table constraint; any other index is dropped as
' a plain index.
Imports Sydadex.Sql

Public Module ExtensionesDeTableIndex

    <Runtime.CompilerServices.Extension>
    Public Function IsIndex(indexes As IEnumerable(Of TableIndex), fieldName As String) As Boolean
        Return GetTableIndexOf(indexes, fieldName) IsNot Nothing
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function GetTableIndexOf(indexes As IEnumerable(Of TableIndex), fieldName As String) As TableIndex
        ' Only single-column indexes can match, so a composite index that includes the field is
        ' skipped and IsIndex returns False for it. When several indexes match, the first one
        ' wins.
        Return indexes.EmptyIfNull.FirstOrDefault(Function(index) index.ColumnsCount = 1 AndAlso index.Column.EsEquivalente(fieldName))
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function DropAction(index As TableIndex, tableName As String) As EngineAction
        Return index.DropAction(tableName.ToIdentifier)
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function DropAction(index As TableIndex, tableName As IIdentifier) As EngineAction
        ' The string overload converts the table name and then comes here, so both overloads pick
        ' the drop kind the same way.
        If index.HasConstraint Then
            Return New DropTableConstraintAction(tableName, index)
        End If

        Return New DropTableIndexAction(tableName, index)
    End Function

End Module
