''' <summary>
''' A set of table models joined by their joins, shown by the data model diagram (a bulk
''' importation job).
''' </summary>
Public Interface IDataModel
    ReadOnly Property TableModels As IEnumerable(Of ITableModel)

    ''' <summary>
    ''' Drops what the model has remembered about its sources, so the next read sees them again.
    ''' </summary>
    Sub Forget()
End Interface
