Namespace Paneles
Partial Public Class PanelValores
    ''' <summary>The clone of the panel its view binds to.</summary>
    Private Clon As Clon
End Class
End Namespace
