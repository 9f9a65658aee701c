''' <summary>
''' Builds a fresh EngineContext that carries the credentials as an Amazon key or a GitHub token,
''' chosen by runtime type; any other kind leaves both unset.
''' </summary>
Public Module ExtensionesDeDriveCredentials

    <System.Runtime.CompilerServices.Extension>
    Public Function CreateEngine(credentials As IDriveCredentials) As EngineContext
        Dim engine = New EngineContext
        If TypeOf credentials Is IAmazonKey Then
            engine.AmazonKey = DirectCast(credentials, IAmazonKey)
        ElseIf TypeOf credentials Is IGitHubToken Then
            engine.GitHubToken = DirectCast(credentials, IGitHubToken)
        End If
        Return engine
    End Function

End Module
