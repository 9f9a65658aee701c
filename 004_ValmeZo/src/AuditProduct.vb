''' <summary>
''' Información de versión del producto <see cref="Sydadex.SDL.Core.SDLServer"/>. Esta clase sirve para la compatibilidad con una antigua manera de información sobre la versión.
''' </summary>
Public Class AuditProduct
    Public Property ReleaseName As String
    Public Property ProductDescription As String
    Public Property ReleaseDescription As String
    Public Property ReleaseMode As String
    Public Property UpdateUrl As String
    Public Property [Date] As Date?
    Public Property ExpirationDate As Date?
    Public Property Version As String
    Public Property SetupName As String
    Public Property SetupUri As String
End Class
