''' <summary>
''' Representa cualquier objeto que pueda dar una semilla para guardar/leer con bloqueo
''' </summary>
Public Interface ISeed
    Function Hash() As String
End Interface
