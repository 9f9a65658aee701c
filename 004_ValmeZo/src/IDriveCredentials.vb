''' <summary>
''' Credenciales de una unidad remota (S3, GitHub...).
''' </summary>
Public Interface IDriveCredentials

    Property Name As String

    ''' <summary>
    ''' Comprueba las credenciales contra el servicio.
    ''' </summary>
    Function Verify() As ExecutionResult

End Interface
