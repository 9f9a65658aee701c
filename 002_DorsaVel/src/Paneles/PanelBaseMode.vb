Namespace Paneles
    ''' <summary>
    ''' What accepting a panel does (PanelBase.Mode).
    ''' </summary>
    Public Enum PanelBaseMode
        ''' <summary>Accepting saves the panel's changes.</summary>
        Guardar
        ''' <summary>The panel acts through its own commands; accepting only closes it.</summary>
        Acciones
    End Enum
End Namespace
