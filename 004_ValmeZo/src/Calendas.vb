' Implements ICalendas by passing each call to a new CalendasClient built from the token given
' with that call. No client or token is kept between calls, so each method stands alone and needs
' no call order.
Imports Sydadex.API
Imports Sydadex.API.Calendas


Friend Class Calendas
    Implements ICalendas

    Public Function CreateEvent(projectId As String, ev As [Event], token As String) As [Event] Implements ICalendas.CreateEvent
        Return New CalendasClient(token).CreateEvent(projectId, ev)
    End Function

    Public Function UpsertEvent(ev As [Event], token As String) As [Event] Implements ICalendas.UpsertEvent
        Dim Calendas = New CalendasClient(token)
        ' Unlike the other methods, the token is also passed again to the client's UpsertEvent.
        Return Calendas.UpsertEvent(ev, token)
    End Function

    Public Function GetPageInfoProjectFromId(token As String, projectId As String) As ProjectInfo Implements ICalendas.GetPageInfoProjectFromId
        Return New CalendasClient(token).GetPageInfoProjectFromId(projectId)
    End Function

    Public Function GetPageInfoProject(token As String, username As String, shortName As String) As ProjectInfo Implements ICalendas.GetPageInfoProject
        Return New CalendasClient(token).GetPageInfoProject(username, shortName)
    End Function

    Public Function ValidateToken(token As String) As String Implements ICalendas.ValidateToken
        Return New CalendasClient(token).ValidateToken
    End Function

    Public Function DeleteEvent(token As String, ev As [Event]) As JsonMessage Implements ICalendas.DeleteEvent
        Return New CalendasClient(token).DeleteEvent(ev)
    End Function

    Public Function ReadEvent(token As String, projectId As String, eventId As String) As [Event] Implements ICalendas.ReadEvent
        Return New CalendasClient(token).ReadEvent(projectId, eventId)
    End Function
End Class
