' Calendas API calls for events and projects, each taking a token string; ValidateToken returns a
' string and DeleteEvent a JsonMessage.
Imports Sydadex.API.Calendas

Public Interface ICalendas
    ''' <summary>
    ''' The token's position varies: it comes last here and in CreateEvent, and first or alone in
    ''' the other calls, so check argument order when calling.
    ''' </summary>
    Function UpsertEvent(ev As [Event], token As String) As Sydadex.API.Calendas.Event
    Function GetPageInfoProjectFromId(token As String, projectId As String) As Sydadex.API.Calendas.ProjectInfo
    Function GetPageInfoProject(token As String, username As String, shortName As String) As Sydadex.API.Calendas.ProjectInfo
    Function ValidateToken(token As String) As String
    Function CreateEvent(projectId As String, ev As [Event], token As String) As [Event]
    Function DeleteEvent(token As String, ev As [Event]) As JsonMessage
    Function ReadEvent(token As String, projectId As String, eventId As String) As [Event]
End Interface
