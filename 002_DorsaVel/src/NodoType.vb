' Leaf node for a Type, shown by SDLOrName with the type's icon, and not droppable.
Imports ValmeZo

Public Class NodoType : Inherits Nodo

    Public Property Type As Type
    Sub New(type As Type)

        Me.Type = type
        Dropable = False
        Texto = type.SDLOrName
        Icono = type.Icon

    End Sub

End Class
