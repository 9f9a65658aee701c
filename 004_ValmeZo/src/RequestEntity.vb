' Logs one HTTP request: the constructor stamps the start time and request details, and
' SaveResponse, called once the response is ready, records the end time, user and status code
' before writing the row to a LogDatabase over the given data source.
Imports Microsoft.AspNetCore.Http
Imports Sydadex.Sql

Public Class RequestEntity
    Inherits Entity
    Implements IRequestEntity

    Private _EndTime As Date

    Public Sub New()
    End Sub

    Public Sub New(host As String, path As String, remoteIP As String)
        StartTime = Now
        Me.Host = host
        Me.Path = path
        Me.RemoteIP = remoteIP
    End Sub

    ''' <summary>
    ''' The authenticated user may be absent from the context, which leaves AuthenticationMode and
    ''' Username as Nothing.
    ''' </summary>
    Public Sub SaveResponse(dataSource As IDataSource, context As HttpContext)
        EndTime = Now
        Dim tmpUser = context.Get(Of AuthenticatedUser)()
        AuthenticationMode = tmpUser?.Mode.ToString
        Username = tmpUser?.Username
        StatusCode = context.Response.StatusCode
        Dim DB = New LogDatabase(dataSource)

        DB.AddEntity(Me)
        DB.AcceptChanges()
    End Sub

    Public Property IdRequest As Long Implements IRequestEntity.IdRequest
    Public Property Host As String Implements IRequestEntity.Host
    Public Property Path As String Implements IRequestEntity.Path
    Public Property StartTime As Date Implements IRequestEntity.StartTime
    Public Property EndTime As Date Implements IRequestEntity.EndTime
        Get
            Return _EndTime
        End Get
        Set(value As Date)
            _EndTime = value
            ' Duration is derived here from StartTime, so StartTime must be set first;
            ' 10:00:00.000 to 10:00:01.250 gives 1250, and spans beyond the Integer range throw
            ' OverflowException.
            MsDuration = CType(value.Subtract(StartTime).TotalMilliseconds, Integer)
        End Set
    End Property
    Public Property MsDuration As Integer Implements IRequestEntity.MsDuration
    Public Property AuthenticationMode As String Implements IRequestEntity.AuthenticationMode
    Public Property Username As String Implements IRequestEntity.Username
    Public Property StatusCode As Integer Implements IRequestEntity.StatusCode
    Public Property RemoteIP As String Implements IRequestEntity.RemoteIP
End Class
