''' <summary>
''' Carries the previous and the new active environment when a collection's active environment
''' changes.
''' </summary>
Public Class EntornoActivoCambiadoEventArgs
    Inherits EventArgs
    Public Property OldEntorno As EtlEnvironment
    Public Property NewEntorno As EtlEnvironment


    Public Sub New(old As EtlEnvironment, nuevo As EtlEnvironment)
        OldEntorno = old
        NewEntorno = nuevo
    End Sub

End Class
