''' <summary>
''' A schema as a data model: its tables, read once until Forget.
''' </summary>
Partial Public Class SchemaInfo
    Implements IDataModel

    Private ReadOnly Property TableModels As IEnumerable(Of ITableModel) Implements IDataModel.TableModels
        Get
            If _Tables Is Nothing Then _Tables = Tables
            Return _Tables
        End Get
    End Property

    Public Sub Forget() Implements IDataModel.Forget
        ForgetTablesAndRoutines()
    End Sub

End Class
