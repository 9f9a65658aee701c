''' <summary>
''' Drive credentials that hold a name and a GitHub token string.
''' </summary>
<Sql.SDL("GITHUB TOKEN", Sql.SerializationModes.Economy)>
Public Interface IGitHubToken
    Inherits IDriveCredentials
    Property Name As String
    Property Token As String
End Interface
