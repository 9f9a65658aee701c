''' <summary>
''' The join of a table of a data model to the table it references (ParentName), through the
''' columns of the table listed in UsingColumnsTable.
''' </summary>
Public Interface IJoinModel
    ReadOnly Property ParentName As String
    ReadOnly Property UsingColumnsTable As IEnumerable(Of String)
End Interface
