' Contract for panel views that can refresh themselves and say whether activating them should
' trigger a refresh.
Namespace Reports

    Public Interface IPanelContentView

        ReadOnly Property UpdateOnActivateView As Boolean

        Sub Actualizar()

    End Interface

End Namespace
