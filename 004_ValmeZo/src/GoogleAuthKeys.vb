''' <summary>
''' Holds a Google client ID and client secret pair.
''' </summary>
<Sql.Sdl("GOOGLE AUTH KEYS")>
Public Class GoogleAuthKeys
    Public Property ClientId As String
    Public Property ClientSecret As String
End Class
