' Builds an auto-expanding tree from a hierarchy: the root node lists its items, and each item
' node recursively lists its own Items.
Imports ValmeZo

Public Class NodeHierarchy
    Inherits Nodo

    Sub New(h As Hierarchy)
        AutoLeerHijos = True
        AutoExpandir = True

        ObtenedorHijos = Function(a) h

        ConstructorNodos = Function(item) New NodeHierarchicalItem(item)
    End Sub
End Class

Public Class NodeHierarchicalItem
    Inherits Nodo

    Sub New(h As HierarchyItem)
        Texto = h.Name
        AutoLeerHijos = True
        AutoExpandir = True

        ObtenedorHijos = Function(a) h.Items

        ConstructorNodos = Function(item) New NodeHierarchicalItem(item)

        ' Item nodes show the item name, a fixed element icon and the item's tooltip.
        Icono = Recursos.BitmapImage("/Resources/img/32x32/element.png")
        MyBase.ToolTip = h.Tooltip
    End Sub
End Class
