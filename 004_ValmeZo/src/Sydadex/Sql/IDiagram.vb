Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Tree of the tables a query reaches from its central table: each node is a table, the join
    ''' that reaches it and the paths that go on from it.
    ''' </summary>
    Public Interface IDiagram
        ReadOnly Property Table As ITable
        ReadOnly Property Join As IJoin
        ReadOnly Property Paths As IEnumerable(Of IDiagram)
        ReadOnly Property IsReachableFromCenter As Boolean
    End Interface
End Namespace
