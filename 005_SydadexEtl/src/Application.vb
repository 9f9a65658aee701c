' Sets up the Sydadex application host for the ETL tool. It supplies View.MainWindow as the main
' window, loads EtlUserProperties as the user settings, and declares the command identifiers that
' the view extensions use.
Imports System.Windows
Imports ValmeZo
Imports DorsaVel

Public Class Application
    Inherits SydadexApplication

    ''' <summary>
    ''' SetAsExecuteCommand assigns this value as the Id of a command.
    ''' </summary>
    Public Const ExecuteCommandId = "EXECUTE"

    Public Const OpenInEditorCommandId = "OpenInEditor"
    Public Const LastLogsCommandId = "LastLogs"

    Public Overrides Function NewMainWindow() As Window
        Return New View.MainWindow
    End Function

    ''' <summary>
    ''' Shared and typed accessor that returns the current application's UserProperties as
    ''' EtlUserProperties.
    ''' </summary>
    Overloads Shared ReadOnly Property UserProperties As EtlUserProperties
        Get
            Return SydadexApplication.Current.UserProperties
        End Get
    End Property

    Protected Overrides Function ReadUserProperties() As IUserProperties(Of RecentFile)
        Return EtlUserProperties.Read()
    End Function

End Class
