Namespace Controls
Partial Public Class TreeViewExtendido

    ''' <summary>
    ''' Raised after the tree's root node (NodoPadre) was replaced and the tree rebuilt from it.
    ''' </summary>
    Public Event NodoPadreChanged As EventHandler

    Private Sub RaiseNodoPadreChanged()
        RaiseEvent NodoPadreChanged(Me, EventArgs.Empty)
    End Sub

End Class
End Namespace
