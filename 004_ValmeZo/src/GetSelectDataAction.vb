Public Class GetSelectDataAction : Inherits EngineAction
    Private ReadOnly Catalog As ICommonCatalog
    Private ReadOnly Description As String
#Region "Data"
    Public Property Data() As DataTable
#End Region

#Region "Source"
    Public Property CronoSqlCode As String
#End Region

    ''' <summary>
    ''' The description is only what ToString returns; it defaults to "SELECT DATA".
    ''' </summary>
    Public Sub New(catalog As ICommonCatalog, cronoSql As String, Optional description As String = "SELECT DATA")
        Me.Catalog = catalog
        CronoSqlCode = cronoSql
        Me.Description = description
    End Sub
    ''' <summary>
    ''' Reads the query through the catalog, so its dialect, server endpoints and authorization
    ''' apply, and keeps the result in Data.
    ''' </summary>
    Public Overrides Sub Invoke(engine As EngineContext)
        Dim req As New SydadexSqlExecutionRequest(Me.CronoSqlCode, Me.Catalog.EngineContext) With {.Name = Me.Description}
        Me.SydadexSqlRequests.Add(req)
        Me.Data = Me.Catalog.ExecuteQuery(req)
        Me.RowCount = Me.Data.Rows.Count
        Me.Logger.WriteLine(String.Format(Language.Literals.ParameterRowsRead, Me.RowCount))
    End Sub
    Public Overrides Function ToString() As String
        Return Description
    End Function
End Class
