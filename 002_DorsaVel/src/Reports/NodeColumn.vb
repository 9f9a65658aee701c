' Tree node for one query column, shown by its alias and the icon of its expression. A view model
' over the column builds its popup menu, and the first menu command doubles as the double-click
' action.
Namespace Reports
    Public Class NodeColumn
        Inherits Nodo
        Implements INodeReorganizable(Of QueryColumn)
        Implements IColumnView

#Region " Propiedades "
        Private _Column As Common.QueryColumn

        Public ReadOnly Property Item As Common.QueryColumn Implements INodeReorganizable(Of Common.QueryColumn).Item
            Get
                Return _Column
            End Get
        End Property

        Protected ReadOnly ViewModel As QueryColumnViewModel
#End Region

        Public Sub New(col As QueryColumn)
            _Column = col
            Texto = col.Alias
            ViewModel = New QueryColumnViewModel(col)
            Icono = col.CronoExpression.Icon
            AllowDrop = True
            PopupItems = ViewModel.PopUpItems(Me)
            ' The view model must return at least one popup item, and that item's command must be
            ' a Comando for this cast to succeed.
            ComandoDobleClick = CType(PopupItems.First.Command, Comando)
        End Sub


        Public Function ColumnasSeleccionadas() As IEnumerable(Of QueryColumn) Implements IColumnView.ColumnasSeleccionadas
            ' Only NodeColumn siblings under the real parent are checked, and those in the
            ' multiple selection yield their columns.
            Return ExtensionesDeItemsControls.SubNodos(Of NodeColumn)(PadreReal).Where(Function(node) node.IsMultipleSelected).Select(Function(node) node.Item)
        End Function

    End Class
End Namespace
