''' <summary>
''' Assembly-internal startup history: the first and last startup dates, a startup count, the last
''' session guid and the versions installed over time.
''' </summary>
<Sql.SDL("HISTORY")>
Friend Interface IHistory
    Property LastSessionGuid As String
    Property InstalledVersions As IEnumerable(Of HistoricVersion)
    Property FirstStartupDate As Date
    Property LastStartupDate As Date
    Property StartupsCount As Integer
End Interface
