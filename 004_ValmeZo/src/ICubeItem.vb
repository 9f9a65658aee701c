' A named cube item with an expression and child items, so items form a tree.
Imports Sydadex.Sql

Public Interface ICubeItem

    Property Guid As String
    Property Name As String
    Property AutomaticName As Boolean
    Property Expression As IExpression
    Property Subitems As List(Of ICubeItem)

End Interface
