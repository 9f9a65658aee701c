' Application settings marked for SDL serialization: the selected view, where the preview sits,
' and column settings for each kind of grid.
Imports Sydadex.Sql


<SDL("APP CONFIGURATION")>
Public Interface IAppConfiguration

    Property SelectedViewName As String
    Property PreviewLocation As PreviewLocation

    Property TableColumns As TableColumns
    Property ProcedureColumns As ProcedureColumns
    Property OtherColumns As OtherColumns
    Property FileColumns As FileColumns
    Property ImplementationColumns As ImplementationColumns
    Property JobColumns As JobColumns

End Interface
