''' <summary>
''' Event data carrying a Dashboard and an Exception, both fixed at construction, plus a Handled
''' flag that handlers can set.
''' </summary>
Public Class DashboardCatalogErrorEventArgs
    Inherits EventArgs

    Public ReadOnly Property Dashboard As Dashboard
    Public ReadOnly Property Exception As Exception
    Property Handled As Boolean

    Sub New(dashboard As Dashboard, ex As Exception)
        Me.Dashboard = dashboard
        Me.Exception = ex
    End Sub

End Class
