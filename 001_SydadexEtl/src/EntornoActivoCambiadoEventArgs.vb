''' <summary>
''' OldEntorno or NewEntorno is Nothing when no environment was or becomes active.
''' </summary>
Public Class EntornoActivoCambiadoEventArgs
    Inherits EventArgs
    Public Property OldEntorno As Entorno
    Public Property NewEntorno As Entorno


    Public Sub New(old As Entorno, nuevo As Entorno)
        OldEntorno = old
        NewEntorno = nuevo
    End Sub

End Class
