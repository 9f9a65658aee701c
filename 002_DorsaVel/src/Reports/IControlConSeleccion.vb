' Contract for controls with row selection: clear it, read the selected DataRows, or set it from
' DataRowViews.
Imports System.Collections.Generic
Imports System.Data

Namespace Reports
    Public Interface IControlConSeleccion
        Sub ClearSelection()
        ReadOnly Property FilasSeleccionadas As IEnumerable(Of DataRow)
        Sub SetSeleccion(rowViews As IEnumerable(Of DataRowView))
    End Interface

End Namespace
