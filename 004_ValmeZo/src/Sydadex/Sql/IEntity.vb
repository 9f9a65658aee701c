Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Record of a Database: an Entity subclass mapped to one table.
    ''' </summary>
    Public Interface IEntity
    End Interface
End Namespace
