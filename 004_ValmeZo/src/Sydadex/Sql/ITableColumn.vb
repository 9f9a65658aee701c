Namespace Global.Sydadex.Sql
    Public Interface ITableColumn
        Property Name As String
        ''' <summary>
        ''' Table is a settable back-reference to the ITable whose TableColumns can list this
        ''' column.
        ''' </summary>
        Property Table As ITable
        Property DataType As String
        Property IsNullable As Boolean
        Property IsIdentity As Boolean
    End Interface
End Namespace
