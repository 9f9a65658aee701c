' Engine action that runs a query and creates one Calendas event per returned row. Connection and
' token fall back to the engine's when they are not set on the action. A missing calendar ID or
' token raises CalendasTokenMissingException before any query runs. Each event's ID is logged as
' it is created.
Imports Crono.Sql

<SDL("PUBLISH CALENDAS")>
<Category("Ejecución")>
Public Class PublishCalendasAction
    Inherits Common.EngineAction

    Public Property CalendasID As String
    Public Property CalendasToken As String
    Public Property Connection As Sql.IDataSource
    Public Property Data As Sql.ICronoConsulta

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        ' Storing the fallback in the property matters, because GetEvents reads Connection when
        ' its query runs.
        Connection = Connection.IfIsNull(engine.Connection)
        Dim token = CalendasToken.IfIsNull(engine.CalendasToken?.Token)
        If CalendasID Is Nothing Or token Is Nothing Then Throw New Common.CalendasTokenMissingException

        For Each item In Me.GetEvents
            Dim calendas_event = Common.Statics.Calendas.CreateEvent(item.Calendar, item, token)
            Logger.WriteLine($"{ValmeZo.Language.Literals.EventCreatedColon} {calendas_event.Id}")
        Next
    End Sub

    ''' <summary>
    ''' Runs lazily: the query executes only when Invoke's loop starts enumerating. Each row's
    ''' columns are matched by the names of Event's properties. EndDate is read as nullable, so rows
    ''' may leave it empty, and every event goes to the calendar in CalendasID.
    ''' </summary>
    Friend Iterator Function GetEvents() As IEnumerable(Of API.Calendas.Event)
        Dim tabla = Data.Execute(Connection)
        For Each content As DataRow In tabla.Rows
            Yield New API.Calendas.Event With {.Calendar = CalendasID,
                                               .Name = content.GetValueIfExistsColumn(Of String)(NameOf(API.Calendas.Event.Name)),
                                               .StartDate = content.GetValueIfExistsColumn(Of DateTime)(NameOf(API.Calendas.Event.StartDate)),
                                               .TimeZone = content.GetValueIfExistsColumn(Of String)(NameOf(API.Calendas.Event.TimeZone)),
                                               .EndDate = content.GetValueIfExistsColumn(Of DateTime?)(NameOf(API.Calendas.Event.EndDate)),
                                               .Status = content.GetValueIfExistsColumn(Of String)(NameOf(API.Calendas.Event.Status)),
                                               .IssueUrl = content.GetValueIfExistsColumn(Of String)(NameOf(API.Calendas.Event.IssueUrl))}
        Next
    End Function

End Class
