''' <summary>
''' Tracks one logged query run for a sheet panel through its execution request, along with its
''' exception and its cancel and expiry flags. The Sydadex-named properties read and write the same
''' request and text as the Crono ones.
''' </summary>
Public Class LogQuery

    Public Property SheetName As String
    Public Property PanelName As String
    Public Property CronoSqlExecutionRequest As CronoSqlExecutionRequest
    ''' <summary>
    ''' Current name of CronoSqlExecutionRequest; both read and write the same request.
    ''' </summary>
    Public Property SydadexSqlExecutionRequest As CronoSqlExecutionRequest
        Get
            Return CronoSqlExecutionRequest
        End Get
        Set(value As CronoSqlExecutionRequest)
            CronoSqlExecutionRequest = value
        End Set
    End Property
    Public Property Exception As Exception
    Public Property Cancelled As Boolean = False
    Public Property Expired As Boolean = False
    ''' <summary>
    ''' Captured at construction and used as the start date only until a request is assigned.
    ''' </summary>
    Private ReadOnly _StartDate As Date = Now
    Public ReadOnly Property IsInitialized As Boolean
        Get
            Return CronoSqlExecutionRequest IsNot Nothing
        End Get
    End Property


    Public ReadOnly Property CronoSql As String
        Get
            Return CronoSqlExecutionRequest?.CronoSql
        End Get
    End Property

    Public ReadOnly Property SydadexSql As String
        Get
            Return CronoSql
        End Get
    End Property

    Public ReadOnly Property FechaInicio As Date
        Get
            If IsInitialized Then
                Return CronoSqlExecutionRequest.CreationDate
            Else
                Return _StartDate
            End If
        End Get
    End Property

    Public ReadOnly Property Ejecutado As Boolean
        Get
            ' Without a request this is False, even if one was never started.
            Return IsInitialized AndAlso CronoSqlExecutionRequest.IsEnded
        End Get
    End Property

    Public ReadOnly Property Ejecutando As Boolean
        Get
            ' Running means no exception, not cancelled and not ended. So a log with no request
            ' yet also counts as running, and Expired does not affect it.
            Return Exception Is Nothing AndAlso Not Cancelled AndAlso Not Ejecutado
        End Get
    End Property

    Public Sub Cancelar()
        Cancelled = True
    End Sub

End Class
