
' A save request for a report: a path, a name and the report itself held as a string.
#Region "INFRASTRUCTURE"

<Sql.SDL("SAVE ANALYSIS REPORT")>
Public Interface ISaveAnalysisReport
    Property Path As String
    Property Name As String
    Property Report As String
End Interface

#End Region
