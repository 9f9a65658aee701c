Namespace Controls
Partial Public Class ControlVerValoresTabla

    ''' <summary>
    ''' The query whose rows are shown, under its current name: the same value as CronoSql.
    ''' </summary>
    Public Property SydadexSql As String
        Get
            Return CronoSql
        End Get
        Set(value As String)
            CronoSql = value
        End Set
    End Property

    Private _EngineContext As ValmeZo.EngineContext
    ''' <summary>
    ''' The engine the rows are read with: its connection becomes the grid's Connection.
    ''' </summary>
    Public Property EngineContext As ValmeZo.EngineContext
        Get
            Return _EngineContext
        End Get
        Set(value As ValmeZo.EngineContext)
            _EngineContext = value
            Connection = value?.Connection
        End Set
    End Property

    ''' <summary>
    ''' The row count text of the last refresh ("N rows").
    ''' </summary>
    Public ReadOnly Property RowsText As String
        Get
            Return CStr(numFilas.Content)
        End Get
    End Property

    ''' <summary>
    ''' The column count text of the last refresh ("N columns").
    ''' </summary>
    Public ReadOnly Property ColumnsText As String
        Get
            Return CStr(numColumnas.Content)
        End Get
    End Property

End Class
End Namespace
