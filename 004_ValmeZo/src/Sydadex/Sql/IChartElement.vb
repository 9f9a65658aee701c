Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Element of a chart or grid definition (header, legend, serie, column...).
    ''' </summary>
    Public Interface IChartElement
    End Interface
End Namespace
