''' <summary>
''' Nombre actual de CronoSqlExecutionRequest: una petición de código Sydadex SQL que se traduce
''' a sentencias SQL y se ejecuta registrando tiempos, filas y errores.
''' </summary>
Public Class SydadexSqlExecutionRequest
    Inherits CronoSqlExecutionRequest

    Public Sub New(sentence As Sql.IStatement, context As EngineContext)
        MyBase.New(sentence, context)
    End Sub

    Public Sub New(sydadexSql As String, Optional context As EngineContext = Nothing)
        MyBase.New(sydadexSql, context)
    End Sub

    Public Property SydadexSql As String
        Get
            Return Me.CronoSql
        End Get
        Set(value As String)
            Me.CronoSql = value
        End Set
    End Property

    Public ReadOnly Property SydadexSqlInfo As String
        Get
            Return Me.CronoSqlInfo
        End Get
    End Property

End Class
