Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A statement that returns rows (SELECT, or GRID/CHART/CSV over a SELECT).
    ''' </summary>
    Public Interface IQueryStatement
        Inherits IStatement
        ''' <summary>The SELECT itself.</summary>
        ReadOnly Property Query As IQueryStatement
    End Interface
End Namespace
