Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Class whose public properties map one to one to the columns of a database table; the
    ''' table name comes from its NonTranslatableDescription and the key from its PrimaryKey
    ''' properties.
    ''' </summary>
    Public Interface ITableRow
    End Interface
End Namespace
