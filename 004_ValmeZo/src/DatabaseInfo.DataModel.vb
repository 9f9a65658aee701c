''' <summary>
''' A database as a data model: all its tables, read once until Forget.
''' </summary>
Partial Public Class DatabaseInfo
    Implements IDataModel

    Private ReadOnly Property TableModels As IEnumerable(Of ITableModel) Implements IDataModel.TableModels
        Get
            Return AllTables()
        End Get
    End Property

    ''' <summary>
    ''' Drops every list read so far, so the next read asks the database again.
    ''' </summary>
    Public Sub Forget() Implements IDataModel.Forget
        _Schemas = Nothing
        _AllTables = Nothing
        _AllRoutines = Nothing
        _AllIndexes = Nothing
        _AllColumns = Nothing
        _AllForeignKeys = Nothing
        _AllConstraints = Nothing
    End Sub

End Class
