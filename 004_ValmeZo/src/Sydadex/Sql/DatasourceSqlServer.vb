Imports System.Data.SqlClient

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Base de datos de un servidor SQL Server. Sin usuario se conecta con seguridad integrada.
    ''' </summary>
    <SDL("SQL SERVER")>
    Public Class DatasourceSqlServer
        Implements IDataSource

        Public Property Name As String Implements IDataSource.Name

        Public Property Server As String

        Public Property DatabaseName As String

        Public Property IntegratedSecurity As Boolean

        Public Property Username As String

        <SerializeEncryptedAttrribute>
        Public Property Password As String

        Public Property Dialect As SqlDialect? Implements IDataSource.Dialect

        <NoSerialize>
        Public ReadOnly Property ConnectionString As String Implements IDataSource.ConnectionString
            Get
                ' A Nothing Server becomes an empty DataSource so the builder always gets a
                ' string. InitialCatalog is set only for a non-empty DatabaseName; otherwise the
                ' server's default database is used.
                Dim builder As New SqlConnectionStringBuilder With {
                    .DataSource = If(Me.Server, String.Empty)
                }
                If Not String.IsNullOrEmpty(Me.DatabaseName) Then builder.InitialCatalog = Me.DatabaseName
                ' Without a user name the connection uses the Windows account.
                If Me.IntegratedSecurity OrElse String.IsNullOrEmpty(Me.Username) Then
                    ' IntegratedSecurity set to True wins over a given Username, so neither the
                    ' user nor the Password goes into the string.
                    builder.IntegratedSecurity = True
                Else
                    builder.UserID = Me.Username
                    ' A Nothing Password is passed on as an empty string.
                    builder.Password = If(Me.Password, String.Empty)
                End If
                Return builder.ConnectionString
            End Get
        End Property

        Public Overrides Function ToString() As String
            ' Example: Server "srv" with DatabaseName "Sales" gives "srv.Sales", and without a
            ' database just "srv". A Nothing Server and no database give Nothing.
            If String.IsNullOrEmpty(Me.DatabaseName) Then Return Me.Server
            Return $"{Me.Server}.{Me.DatabaseName}"
        End Function

    End Class

End Namespace
