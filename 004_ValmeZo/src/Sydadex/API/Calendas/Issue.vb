' Holds one issue, linked to a project by ProjectKey and to an outside source by Source and
' SourceKey.
Imports ValmeZo
Namespace Global.Sydadex.API.Calendas
Public Class Issue

    Public Property Key As String
    Public Property ProjectKey As String
    Public Property Source As String
    Public Property SourceKey As String

    Public Property IssueNumber As Nullable(Of Integer)
    Public Property Title As String
    Public Property Description As String
    Public Property Url As String

    Public Property CreationDate As DateTimeOffset

    Public Property ClosedDate As Nullable(Of DateTimeOffset)

    ''' <summary>
    ''' IsOpen is stored apart from ClosedDate, so nothing here keeps the two in agreement.
    ''' </summary>
    Public Property IsOpen As Boolean

    Public Property Author As String
End Class
End Namespace
