Imports ValmeZo
Imports DorsaVel.Paneles

Namespace Reports
Partial Public Class PanelSeleccionCatalogo

    ''' <summary>
    ''' Asks for a catalog (no new cubes here); Nothing when the panel is cancelled.
    ''' </summary>
    Public Shared Function SelectCatalogDefinition() As CatalogDefinition
        Dim p As New PanelSeleccionCatalogo(False)
        Return If(VentanaBase.MostrarVentana(p), p.CatalogDefinitionSeleccionado, Nothing)
    End Function

End Class
End Namespace
