Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Old name of ISydadexConsulta.
    ''' </summary>
    Public Interface ICronoConsulta
        Inherits ISydadexConsulta
        ''' <summary>Old name of SydadexSql.</summary>
        Function CronoSql() As String
        ''' <summary>The T-SQL of the query.</summary>
        ReadOnly Property SQL As String
    End Interface
End Namespace
