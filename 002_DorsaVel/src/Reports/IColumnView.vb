' IColumnView reports the query columns selected in a view, and IGridColumnView adds a settable
' selection flag.
Imports ValmeZo

Namespace Reports

    Public Interface IColumnView

        Function ColumnasSeleccionadas() As IEnumerable(Of QueryColumn)

    End Interface

    Public Interface IGridColumnView
        Inherits IColumnView

        Property IsSelected As Boolean

    End Interface

End Namespace
