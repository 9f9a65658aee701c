Namespace Global.Sydadex.Sql
    ''' <summary>CHART [options] SELECT ...: the rows drawn as a chart.</summary>
    Public Class ChartStatement
        Inherits QueryCommandStatement
    End Class
End Namespace
