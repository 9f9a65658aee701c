' Edits the SQL Server connection used for local cubes, which is loaded from and saved to the
' common configuration. The panel keeps the connection as separate properties (version, server
' name, credentials, database name), and DefaultConnection converts between them and a
' DatasourceSqlServer in both directions. A known server version supplies the server name from its
' description and forces integrated security. Only the Other version uses a typed server name and
' optional credentials. The test, create and drop commands work on a connection with the database
' name cleared, so they reach the server even when the database does not exist yet.
Imports Sydadex.Sql
Imports System.ComponentModel
Imports System.Windows
Imports ValmeZo.Config
Imports ValmeZo

Namespace Paneles
Public Class PanelSelectDefaultConnection
    Inherits PanelBase


    Public Property SqlServerVersion As SqlServerVersions
#Disable Warning CA1065
    Public ReadOnly Property IsCustomServer As Boolean
        Get
            Return SqlServerVersion = SqlServerVersions.Other
        End Get
    End Property
#Enable Warning CA1065
    Public Property DefaultConnection As DatasourceSqlServer
        Get
            ' A new object is built on every read, so callers may change the returned connection
            ' without touching the panel's fields. Username and password are set only without
            ' integrated security, which through IntegratedSecurity happens only for a custom
            ' server.
            Dim Source As New DatasourceSqlServer With {
                .Server = ServerName,
                .IntegratedSecurity = IntegratedSecurity
            }
            If Not Source.IntegratedSecurity Then
                Source.Username = UserName
                Source.Password = Password
            End If
            Source.DatabaseName = DatabaseName
            Return Source
        End Get
        Set(ByVal Value As DatasourceSqlServer)
            ' The name is reset first so a recognised version does not keep a previously typed
            ' name. For example, a Server equal to the v12 description selects v12, and ServerName
            ' then reads that description; any other text, such as a remote host name, selects
            ' Other and is kept as typed.
            ServerName = System.Environment.MachineName
            If Value.Server = SqlServerVersions.SqlServer2008R2.DescriptionAttribute Then
                SqlServerVersion = SqlServerVersions.SqlServer2008R2
            ElseIf Value.Server = SqlServerVersions.v11.DescriptionAttribute Then
                SqlServerVersion = SqlServerVersions.v11
            ElseIf Value.Server = SqlServerVersions.v12.DescriptionAttribute Then
                SqlServerVersion = SqlServerVersions.v12
            Else
                SqlServerVersion = SqlServerVersions.Other
                ServerName = Value.Server
            End If
            IntegratedSecurity = Value.IntegratedSecurity
            ' With integrated security, the stored user name and password are left unchanged
            ' rather than cleared.
            If Not Value.IntegratedSecurity Then
                UserName = Value.Username
                Password = Value.Password
            End If
            DatabaseName = Value.DatabaseName
        End Set
    End Property

    Public Property ServerName As String
        Get
            If SqlServerVersion = SqlServerVersions.Other Then Return ServerNameProperty Else Return SqlServerVersion.DescriptionAttribute
        End Get
        Set(ByVal Value As String)
            ServerNameProperty = Value
        End Set
    End Property
    ''' <summary>
    ''' Used as the custom server name until a connection or the user sets another one.
    ''' </summary>
    Dim ServerNameProperty As String = System.Environment.MachineName

    Public Property UserName As String
        Get
            ' Reads as Nothing while integrated security is on, but the typed value stays in the
            ' backing field and reappears if it is turned off.
            If IntegratedSecurity Then Return Nothing Else Return UserNameProperty
        End Get
        Set(ByVal Value As String)
            UserNameProperty = Value
        End Set
    End Property
    Dim UserNameProperty As String

    Public Property Password As String
        Get
            If IntegratedSecurity Then Return Nothing Else Return PasswordProperty
        End Get
        Set(ByVal Value As String)
            PasswordProperty = Value
        End Set
    End Property
    Dim PasswordProperty As String

    Dim IntegratedSecurityProperty As Boolean = True
    Public Property IntegratedSecurity As Boolean
        Get
            ' A known version always reports True whatever was stored; the stored value matters
            ' only for the Other version.
            Return IntegratedSecurityProperty Or Not IsCustomServer
        End Get
        Set(ByVal Value As Boolean)
            IntegratedSecurityProperty = Value
        End Set
    End Property

    Public Property DatabaseName As String

    Private Sub New()
        MyBase.New(ValmeZo.Language.Literals.ServerForLocalCubes)

        InitializeComponent()
        ' Falls back to an empty data source when no connection has been configured.
        DefaultConnection = Config.Common.DefaultCubeConnection.IfIsNull(New DatasourceSqlServer)
        StartSize = New Size(MinWidth, MinHeight)
        IsHeightSizable = False
        IsWidthSizable = False


        DataContext = New Clon(Me)
    End Sub
    Public Overrides Function GuardarCambios() As Boolean
        ' Stores the connection rebuilt from the current fields and saves the configuration; the
        ' result is always True.
        Config.Common.DefaultCubeConnection = DefaultConnection
        Config.Common.Save()
        Return True
    End Function
    Private Function ConnectionToServer() As DatasourceSqlServer
        Dim Connection As DatasourceSqlServer = DefaultConnection
        ' Cleared so the test, create and drop operations connect to the server itself. Because
        ' the getter builds a new object, the panel's DatabaseName is unaffected.
        Connection.DatabaseName = Nothing
        Return Connection
    End Function
    Public Property TestConnectionCommand As New Comando(Sub() TestConnection())
    Public Sub TestConnection()
        UserInteraction.Box(ConnectionToServer.TestConnection)
    End Sub

    Public Property CreateDatabaseCommand As New Comando(Sub() CreateDatabase())
    Dim DatabaseNeededMessage = ValmeZo.Language.Literals.YouMustSpecifyDataBaseNameForLocalCubes
    Public Sub CreateDatabase()
        If DatabaseName.IsNullOrEmpty Then
            UserInteraction.BoxWarning(DatabaseNeededMessage)
            Exit Sub
        End If
        ' The server must answer before the create action runs; otherwise the failed test result
        ' is shown instead.
        Dim Result = ConnectionToServer.TestConnection
        If Result.ResultType = ExecutionResultType.Correct Then
            ' ConnectionToServer is read again here and gives a second new connection, also
            ' without a database name.
            Dim Context As New Common.EngineContext With {.Connection = ConnectionToServer}
            Dim Action As New CreateDatabaseAction(DatabaseName)
            Try
                Context.Execute(Action)
                UserInteraction.Box(ValmeZo.Language.Literals.TheDatabaseWasCreatedAndConnectionHasBeenEstablishedCorrectly)
            Catch ex As Exception
                UserInteraction.BoxError(ex)
            End Try
        Else
            UserInteraction.Box(Result)
        End If
    End Sub

    Public Property DropDatabaseCommand As New Comando(Sub() DropDatabase())
    Public Sub DropDatabase()
        If DatabaseName.IsNullOrEmpty Then
            UserInteraction.BoxWarning(DatabaseNeededMessage)
            Exit Sub
        End If
        Dim Result = ConnectionToServer.TestConnection
        If Result.ResultType = ExecutionResultType.Correct Then
            ' Nothing is dropped unless the user confirms the message that names the database.
            If UserInteraction.Question(String.Format(ValmeZo.Language.Literals.TheDatabaseParameterIsGoingToBeDeletedWithAllItsContentAskAreSureWantContinue, DatabaseName)) Then
                Try
                    ConnectionToServer.DropDatabase(DatabaseName)
                    UserInteraction.Box(ValmeZo.Language.Literals.TheDatabaseHasBeenDeletedSuccessfully)
                Catch ex As Exception
                    UserInteraction.BoxError(ex)
                End Try
            End If
        Else
            UserInteraction.Box(Result)
        End If
    End Sub
    Public Shared Function Show() As Boolean
        Return VentanaBase.MostrarVentana(New PanelSelectDefaultConnection)
    End Function

End Class
End Namespace
