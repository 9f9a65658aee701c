Imports ValmeZo

Namespace Paneles
''' <summary>
''' Options of the SQL text viewer (PanelSql / PanelSydadexSql). An empty Size keeps the panel's own size;
''' Catalog is the catalog the text refers to.
''' </summary>
Public Class PanelSydadexSqlOptions
    Public Property Title As String = "SydadexSQL"
    Public Property IsReadOnly As Boolean = True
    Public Property Size As System.Windows.Size = System.Windows.Size.Empty
    Public Property Catalog As ICommonCatalog
    Public Property AllowCopy As Boolean = True
    Public Property AllowSaveFile As Boolean
End Class
End Namespace
