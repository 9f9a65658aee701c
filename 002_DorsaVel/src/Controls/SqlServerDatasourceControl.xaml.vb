' Editor for a SQL Server data source: server, database, credentials and the integrated-security
' flag. A command lets the user pick the database from a panel that receives the current server
' and credentials. Any error from that step is shown to the user instead of propagating.
Imports Crono.Sql
Imports ValmeZo
Imports DorsaVel.Paneles

Namespace Controls
Partial Public Class SqlServerDatasourceControl
    Inherits DataSourceBaseControl

#Region " Propiedades "
    <ModelProperty>
    Public Property Server As String

    <ModelProperty>
    Public Property DatabaseName As String

    <ModelProperty>
    Public Property IntegratedSecurity As Boolean
        Get
            Return _IntegratedSecurity
        End Get
        Set(value As Boolean)
            ' Turning integrated security on clears Username and Password before the flag is
            ' stored. Turning it off leaves them as they are.
            If value Then
                Username = Nothing
                Password = Nothing
            End If
            _IntegratedSecurity = value
        End Set
    End Property
    Dim _IntegratedSecurity As Boolean

    <ModelProperty>
    Public Property Username As String

    <ModelProperty>
    Public Property Password As String

    ''' <summary>
    ''' Enabled only when the control is not read-only and Server passes IsNotNullOrEmpty.
    ''' </summary>
    Public ReadOnly Property SelectDatabaseCommand As New Comando(Sub() SelectDatabase, Function() Not IsReadOnly AndAlso Server.IsNotNullOrEmpty)
#End Region
#Region " Contructor "
    Public Sub New()
        DataSource = New DatasourceSqlServer
        InitializeComponent()
    End Sub
#End Region
#Region " Métodos "
    Private Sub SelectDatabase()
        Try
            ' The temporary source has no database name. The current name is passed separately as
            ' the panel's starting value, and the panel's return value replaces it.
            Dim ds As New DatasourceSqlServer With {.Server = Server, .Username = Username, .Password = Password}
            DatabaseName = PanelSelectDatabase.Show(ds, DatabaseName)
        Catch ex As Exception
            UserInteraction.Box(ex)
        End Try
    End Sub
#End Region
#Region " Overrides "
    Protected Overrides Function CopiaDataSource() As IDataSource
        Return New DatasourceSqlServer With {.Server = Server, .DatabaseName = DatabaseName, .Username = Username, .Password = Password}
    End Function
#End Region
End Class
End Namespace
