Namespace Global.Sydadex.Sql
    Public Class SydadexSqlValidationOptions
        Public Property SentenceType As SydadexSqlValidationType = SydadexSqlValidationType.Statement
        ''' <summary>When given, the statements must also transpile in this context.</summary>
        Public Property EngineContext As Object
    End Class
End Namespace
