''' <summary>
''' Ordenamiento por una columna
''' </summary>
Public Class ColumnOrder
    Implements IColumnOrder

    ''' <summary>
    ''' Plain holder. Unset, ColumnName is Nothing and OrderMode is its enum zero value.
    ''' </summary>
    Public Property ColumnName As String Implements IColumnOrder.ColumnName

    Public Property OrderMode As OrderMode Implements IColumnOrder.OrderMode

End Class
