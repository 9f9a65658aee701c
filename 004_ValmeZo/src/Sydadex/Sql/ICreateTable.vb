Namespace Global.Sydadex.Sql
    Public Interface ICreateTable
        Inherits IStatement
        ReadOnly Property IsFactTable As Boolean
        ReadOnly Property Columns As IEnumerable(Of IColumn)
        ''' <summary>
        ''' Returns the names of referenced tables as strings, whereas Columns gives IColumn
        ''' objects.
        ''' </summary>
        Function ForeignTables() As IEnumerable(Of String)
    End Interface
End Namespace
