' Contract for formula panels that accept text through AgregarTexto.
Namespace Reports

    Public Interface IPanelFormula

        Sub AgregarTexto(texto As String)

    End Interface

End Namespace
