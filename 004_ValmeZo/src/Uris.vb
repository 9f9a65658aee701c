Imports Sydadex.Sql

Public MustInherit Class Uris : Implements Sydadex.Sql.IStatic

    ''' <summary>
    ''' Base for every request made by UpdatesWeb.
    ''' </summary>
    Public Shared ReadOnly Property UpdateBase As New Uri("https://updates.vendor.example/")
    Public Shared ReadOnly Property AuditService As New Uri("https://audit.vendor.example")
    Public Shared ReadOnly Property ApiCalendasUri As New Uri("https://calendar-api.vendor.example")

    ''' <summary>
    ''' Read-only properties, each initialized once per process.
    ''' </summary>
    Public Shared ReadOnly Property Calendas As New Uri("https://calendar-portal.example")
    Public Shared ReadOnly Property HelpUri As New Uri("https://help.vendor.example")

End Class
