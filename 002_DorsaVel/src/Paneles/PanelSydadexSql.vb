Namespace Paneles
''' <summary>
''' The SQL text viewer under its Sydadex name: the same panel as <see cref="PanelSql"/> (use
''' PanelSydadexSql.ShowDialog).
''' </summary>
Public Class PanelSydadexSql
    Inherits PanelSql

    Private Sub New()
        MyBase.New(String.Empty)
    End Sub
End Class
End Namespace
