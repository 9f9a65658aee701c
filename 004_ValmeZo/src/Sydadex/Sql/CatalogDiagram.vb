Imports ValmeZo

Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Node of the tree of tables a catalog reaches from a central table: the table, the join that
    ''' reaches it (none at the centre) and the joins that go on from it. A table met again along
    ''' another path appears once more, not reachable from the centre, and is not expanded again.
    ''' </summary>
    Public Class CatalogDiagram
        Implements IDiagram

        Private ReadOnly _Paths As New List(Of IDiagram)

        Public Sub New(table As ITable, join As IJoin, isReachableFromCenter As Boolean)
            Me.Table = table
            Me.Join = join
            Me.IsReachableFromCenter = isReachableFromCenter
        End Sub

        Public ReadOnly Property Table As ITable Implements IDiagram.Table
        Public ReadOnly Property Join As IJoin Implements IDiagram.Join
        Public ReadOnly Property IsReachableFromCenter As Boolean Implements IDiagram.IsReachableFromCenter

        Public ReadOnly Property Paths As IEnumerable(Of IDiagram) Implements IDiagram.Paths
            Get
                Return _Paths
            End Get
        End Property

        ''' <summary>
        ''' The tree of the catalog from the given table, nearest tables first.
        ''' </summary>
        Public Shared Function Create(cat As ICatalog, center As ITable) As CatalogDiagram
            If cat Is Nothing OrElse center Is Nothing Then Return Nothing
            Dim root As New CatalogDiagram(center, Nothing, True)
            Dim seen As New HashSet(Of ITable) From {center}
            Dim pending As New Queue(Of CatalogDiagram)
            pending.Enqueue(root)
            While pending.Count > 0
                Dim node = pending.Dequeue
                For Each jn In cat.JoinsFrom(node.Table)
                    Dim target = jn.Table2
                    If target Is Nothing Then Continue For
                    Dim firstTime = seen.Add(target)
                    Dim child As New CatalogDiagram(target, jn, firstTime)
                    node._Paths.Add(child)
                    If firstTime Then pending.Enqueue(child)
                Next
            End While
            Return root
        End Function

        Public Overrides Function ToString() As String
            Return Table?.TableAlias
        End Function
    End Class
End Namespace
