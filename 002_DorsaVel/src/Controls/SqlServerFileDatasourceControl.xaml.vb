' Editor for a DatasourceSqlServerFile, holding its attach, database, server and download settings
' as plain properties. CopiaDataSource copies all five into a new DatasourceSqlServerFile for the
' connection test.
Imports Crono.Sql

Namespace Controls
Partial Public Class SqlServerFileDatasourceControl
    Inherits DataSourceBaseControl

#Region " Propiedades "
    <ModelProperty>
    Public Property Attach As String

    <ModelProperty>
    Public Property DatabaseName As String

    <ModelProperty>
    Public Property Server As String

    <ModelProperty>
    Public Property Download As String

    <ModelProperty>
    Public Property DownloadDirectory As String
#End Region
#Region " Contructor "
    Public Sub New()
        DataSource = New DatasourceSqlServerFile
        InitializeComponent()
    End Sub
#End Region
#Region " Overrides "
    Protected Overrides Function CopiaDataSource() As IDataSource
        Return New DatasourceSqlServerFile With {.Attach = Attach, .DatabaseName = DatabaseName, .Server = Server, .Download = Download, .DownloadDirectory = DownloadDirectory}
    End Function
#End Region
End Class
End Namespace
