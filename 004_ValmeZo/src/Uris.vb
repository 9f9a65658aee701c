Imports Sydadex.Sql

Public MustInherit Class Uris : Implements Sydadex.Sql.IStatic

    ''' <summary>
    ''' Base for every request made by UpdatesWeb.
    ''' </summary>
    Public Shared ReadOnly Property UpdateBase As Uri
        Get
            Return New Uri(Setting("SYDADEX_UPDATES_URL", "https://updates.vendor.example/"))
        End Get
    End Property
    Public Shared ReadOnly Property AuditService As Uri
        Get
            Return New Uri(Setting("SYDADEX_AUDIT_URL", "https://audit.vendor.example"))
        End Get
    End Property
    Public Shared ReadOnly Property ApiCalendasUri As Uri
        Get
            Return New Uri(Setting("SYDADEX_CALENDAS_API_URL", "https://calendar-api.vendor.example"))
        End Get
    End Property

    ''' <summary>
    ''' The address the environment variable gives (to point the program at another server, such
    ''' as one on this machine), or the usual one; read at each use.
    ''' </summary>
    Private Shared Function Setting(variable As String, defaultAddress As String) As String
        Dim value = Environment.GetEnvironmentVariable(variable)
        Return If(String.IsNullOrWhiteSpace(value), defaultAddress, value.Trim())
    End Function

    ''' <summary>
    ''' Read-only properties, each initialized once per process.
    ''' </summary>
    Public Shared ReadOnly Property Calendas As New Uri("https://calendar-portal.example")
    Public Shared ReadOnly Property HelpUri As New Uri("https://help.vendor.example")

End Class
