Imports ValmeZo

Namespace Paneles
''' <summary>
''' The values one column of a table holds, each once, shown in <see cref="PanelValores"/>.
''' </summary>
Public Class PanelFieldValues

    Public Shared Sub Show(columnName As String, fullTableName As String, context As EngineContext)
        Dim column = $"[{columnName.Replace("]", "]]")}]"
        PanelValores.ShowDialog(New PanelValuesOptions With {
            .EngineContext = context,
            .SydadexSql = $"SELECT DISTINCT {column} FROM {fullTableName} ORDER BY {column}"})
    End Sub

End Class
End Namespace
