Namespace Reports
''' <summary>
''' The query grid's column under its current name; CronoGridColumn holds its behaviour. Columns are
''' created as SydadexGridColumn, so code using either name can cast them.
''' </summary>
Public Class SydadexGridColumn
    Inherits CronoGridColumn

End Class
End Namespace
