Imports ValmeZo

Namespace Paneles
    ''' <summary>
    ''' T is covariant, but DefaultSelected tests any Nodo, not only T.
    ''' </summary>
    Friend Interface IPanelSeleccionNodoOptions(Of Out T As Nodo)

        ReadOnly Property DefaultSelected As Predicate(Of Nodo)

    End Interface
End Namespace
