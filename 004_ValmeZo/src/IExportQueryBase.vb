''' <summary>
''' An item of an export job's tree: a query or a group of items.
''' </summary>
Public Interface IExportQueryBase
    Property Name As String
End Interface
