' Records an invitation to an email address, with its creation time, an optional acceptance time
' and an optional time when the last mail was sent.
Imports ValmeZo
Imports System.Text.Json.Serialization

Namespace Global.Sydadex.API.Calendas
Public Class Invitation
    Public Property Key As String
    Public Property Name As String
    Public Property CalendasId As String
    Public Property CreationDate As Date
    Public Property AcceptedDate As Nullable(Of Date)

    Public Property InvitedEmail As String


    Public Property LastMailSend As Nullable(Of DateTime)

    Public Property InvitedName As String


End Class
End Namespace
