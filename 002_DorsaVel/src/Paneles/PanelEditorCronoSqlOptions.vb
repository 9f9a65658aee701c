Namespace Paneles
''' <summary>
''' Old name of <see cref="PanelEditorSydadexSqlOptions"/>: CronoSql is the text under its old name.
''' </summary>
Public Class PanelEditorCronoSqlOptions
    Inherits PanelEditorSydadexSqlOptions

    Public Property CronoSql As String
        Get
            Return SydadexSql
        End Get
        Set(value As String)
            SydadexSql = value
        End Set
    End Property
End Class
End Namespace
