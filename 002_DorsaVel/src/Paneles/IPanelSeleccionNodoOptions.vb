' Options that a node-selection panel reads: texts and an image, the root node, the starting size,
' a search toggle and an update command. Two Nodo predicates decide which nodes start selected and
' which selections are valid.
Imports ValmeZo

Namespace Paneles
    Friend Interface IPanelSeleccionNodoOptions(Of Out T As Nodo)

        ReadOnly Property DefaultSelected As Predicate(Of Nodo)
        ReadOnly Property Title As String
        ReadOnly Property Description As String
        ReadOnly Property DescriptionImage As String
        ReadOnly Property RootNode As Nodo
        ReadOnly Property SelectionValidator As Predicate(Of Nodo)
        ReadOnly Property StartSize As System.Windows.Size
        ReadOnly Property ShowSearch As Boolean
        ReadOnly Property UpdateNodesCommand As Comando

    End Interface
End Namespace
