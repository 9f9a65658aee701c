Imports Sydadex.Sql

''' <summary>
''' Query of a printable report nested under a parent query whose key columns it inherits.
''' </summary>
<SDL("LINKED QUERY")>
Public Interface ILinkedQuery
    Inherits IContainer(Of ILinkedQuery), IQuery
    Property Name As String
    <Parent> Property Parent As LinkedQuery
    Function ParentKeys() As IEnumerable(Of QueryColumn)
    Function AllParents() As IEnumerable(Of LinkedQuery)
End Interface
