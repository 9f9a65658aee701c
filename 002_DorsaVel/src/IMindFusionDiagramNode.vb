''' <summary>
''' Diagram node contract with a single CargarHijos method.
''' </summary>
Public Interface IMindFusionDiagramNode

    Sub CargarHijos()

End Interface
