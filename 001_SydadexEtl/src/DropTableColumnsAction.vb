''' <summary>
''' Drops columns from a table, one sub-action per column. The columns come either as names with
''' their table or as column info read from the database. Invoke runs each sub-action through the
''' engine in turn, and ToString reports how many there are.
''' </summary>
Public Class DropTableColumnsAction
    Inherits Common.EngineAction

    Private ReadOnly Table As TableStatementInfo
    Private ReadOnly ColumnNames As IEnumerable(Of String)
    Private ReadOnly Columns As IEnumerable(Of Common.ColumnInfo)

    Public Sub New(table As TableStatementInfo, columnNames As IEnumerable(Of String))
        Me.Table = table
        Me.ColumnNames = columnNames
    End Sub

    ''' <summary>
    ''' Columns read from the database: each drop also removes the column's default constraint
    ''' and the foreign keys on it first.
    ''' </summary>
    Public Sub New(columns As IEnumerable(Of Common.ColumnInfo))
        Me.Columns = columns
    End Sub

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        For Each e In MyBase.SubActions
            engine.Execute(e)
        Next
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
        ' Only the ColumnInfo constructor sets Columns. When it is Nothing, the name-based
        ' constructor was used.
        If Me.Columns IsNot Nothing Then
            Return Me.Columns.Select(Function(column) New Common.DropTableColumnAction(column)).ToList
        End If
        ' Each name gets its own drop-column statement, built against the table's main identifier.
        Return Me.ColumnNames.Select(Function(column) New Common.ExecuteNonQueryAction(CStr(Common.ExtensionesDeIForeignKey.DropColumnSql(Me.Table.MainIdentifier, column)))).ToList
    End Function

    Public Overrides Function ToString() As String
        Return String.Format(Common.Language.Literals.DeleteParameterColumns, MyBase.SubActions.Count)
    End Function

End Class
