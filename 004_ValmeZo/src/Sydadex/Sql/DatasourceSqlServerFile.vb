Imports System.Data.SqlClient
Imports ValmeZo

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Base de datos SQL Server que se adjunta desde un fichero (.mdf). Con Download, el fichero se
    ''' descarga antes, una sola vez, en DownloadDirectory.
    ''' </summary>
    <SDL("SQL SERVER FILE")>
    Public Class DatasourceSqlServerFile
        Implements IDataSource

        Public Property Name As String Implements IDataSource.Name

        Public Property Server As String

        Public Property DatabaseName As String

        ''' <summary>
        ''' Ruta del fichero de datos que se adjunta.
        ''' </summary>
        Public Property Attach As String

        ''' <summary>
        ''' Dirección desde la que se descarga el fichero de datos.
        ''' </summary>
        Public Property Download As String

        Public Property DownloadDirectory As String

        Public Property Dialect As SqlDialect? Implements IDataSource.Dialect

        ''' <summary>
        ''' Fichero que se adjunta: Attach, o el descargado de Download cuando se indica.
        ''' </summary>
        Public Function AttachFile() As String
            If String.IsNullOrEmpty(Me.Download) Then Return Me.Attach
            Dim uri As New Uri(Me.Download)
            Dim directory = If(String.IsNullOrEmpty(Me.DownloadDirectory), IO.Path.GetTempPath(), Me.DownloadDirectory)
            Dim fileName = If(String.IsNullOrEmpty(Me.Attach), IO.Path.GetFileName(uri.LocalPath), IO.Path.GetFileName(Me.Attach))
            Dim file As New IO.FileInfo(IO.Path.Combine(directory, fileName))
            If Not file.Exists Then
                file.Directory.Create()
                uri.DownloadTo(file)
            End If
            Return file.FullName
        End Function

        <NoSerialize>
        Public ReadOnly Property ConnectionString As String Implements IDataSource.ConnectionString
            Get
                Dim builder As New SqlConnectionStringBuilder With {
                    .DataSource = If(Me.Server, String.Empty),
                    .IntegratedSecurity = True
                }
                If Not String.IsNullOrEmpty(Me.DatabaseName) Then builder.InitialCatalog = Me.DatabaseName
                Dim file = Me.AttachFile()
                If Not String.IsNullOrEmpty(file) Then builder.AttachDBFilename = file
                Return builder.ConnectionString
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return $"{Me.Server} ({If(Me.Attach, Me.Download)})"
        End Function

    End Class

End Namespace
