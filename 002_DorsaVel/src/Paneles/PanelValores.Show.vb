Imports ValmeZo

Namespace Paneles
''' <summary>
''' The rows to show: a query in SydadexSQL and the engine it runs on.
''' </summary>
Public Class PanelValuesOptions
    Public Property EngineContext As EngineContext
    Public Property SydadexSql As String
End Class

Partial Public Class PanelValores

    ''' <summary>
    ''' Shows the rows the query returns on the connection.
    ''' </summary>
    Public Shared Sub Show(conn As Sydadex.Sql.IDataSource, sydadexSql As String)
        Mostrar(conn, sydadexSql)
    End Sub

    ''' <summary>
    ''' Shows the rows of the options' query: transpiled through the engine's first catalog when it
    ''' has one, otherwise run on the engine's connection.
    ''' </summary>
    Public Shared Sub ShowDialog(options As PanelValuesOptions)
        Dim catalog = TryCast(options.EngineContext.FirstCatalog, ICommonCatalog)
        If catalog IsNot Nothing Then
            Mostrar(catalog, options.SydadexSql)
        Else
            Mostrar(options.EngineContext.Connection, options.SydadexSql)
        End If
    End Sub

End Class
End Namespace
