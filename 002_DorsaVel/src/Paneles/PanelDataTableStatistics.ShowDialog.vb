Imports ValmeZo
Imports Sydadex.Sql

Namespace Paneles
''' <summary>
''' What the statistics of a table need: its name and the engine whose connection reads its rows.
''' </summary>
Public Class PanelDataTableStatisticsOptions
    Public Property TableName As String
    Public Property EngineContext As EngineContext
End Class

Partial Public Class PanelDataTableStatistics

    ''' <summary>
    ''' Reads every row of the table named in the options on the engine's connection and shows the
    ''' statistics of its columns.
    ''' </summary>
    Public Shared Sub ShowDialog(options As PanelDataTableStatisticsOptions)
        Dim rows = ExtensionesDeIForeignKey.SelectAllSql(options.TableName.ToIdentifier()).ExecuteQuery(options.EngineContext)
        VentanaBase.MostrarVentana(New PanelDataTableStatistics(rows))
    End Sub

    ''' <summary>
    ''' Runs the statement on the engine's connection and shows the statistics of the rows it returns.
    ''' </summary>
    Public Shared Sub ShowDialog(ins As IStatement, engine As EngineContext)
        Show(ins, engine)
    End Sub

End Class
End Namespace
