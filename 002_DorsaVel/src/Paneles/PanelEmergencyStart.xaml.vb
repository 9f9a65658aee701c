Namespace Paneles
    Partial Public Class PanelEmergencyStart

    End Class
End Namespace
