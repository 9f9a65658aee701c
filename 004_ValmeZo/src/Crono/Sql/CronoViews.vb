Namespace Global.Crono.Sql

    ''' <summary>
    ''' Nombre anterior de SydadexViews.
    ''' </summary>
    Public Class CronoViews
        Inherits Global.Sydadex.Sql.SydadexViews
    End Class

End Namespace
