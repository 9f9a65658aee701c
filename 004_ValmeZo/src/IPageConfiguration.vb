''' <summary>
''' Print page setup: paper kind held as a string, a landscape flag and four integer margins.
''' </summary>
<Sql.SDL("PAGE CONFIGURATION")>
Public Interface IPageConfiguration
    Property PaperKind As String
    Property IsLandscape As Boolean
    Property MarginLeft As Integer
    Property MarginRight As Integer
    Property MarginTop As Integer
    Property MarginBottom As Integer
End Interface
