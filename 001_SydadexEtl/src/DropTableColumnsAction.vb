Public Class DropTableColumnsAction
    Inherits Common.EngineAction

    Private ReadOnly Table As Tabla
    Private ReadOnly ColumnNames As IEnumerable(Of String)

    Public Sub New(table As Tabla, columnNames As IEnumerable(Of String))
        Me.Table = table
        Me.ColumnNames = columnNames
    End Sub

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        ' Each column drop goes through the engine one at a time, in the order given.
        For Each e In MyBase.SubActions
            engine.Execute(e)
        Next
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
        ' Names are not checked. A repeated name yields a second drop.
        Return Me.ColumnNames.Select(Function(column) New Common.DropTableColumnAction(Me.Table.MainIdentifier, column))
    End Function

    Public Overrides Function ToString() As String
        Return String.Format(Common.Language.Literals.DeleteParameterColumns, MyBase.SubActions.Count)
    End Function

End Class
