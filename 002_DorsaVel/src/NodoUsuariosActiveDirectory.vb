' Group node whose children are the group's users, each built as a user node.
Imports ValmeZo

Public Class NodoUsuariosActiveDirectory
    Inherits Nodo

    Public Sub New(group As ActiveDirectoryGroup)
        Texto = group.Name
        ConstructorNodos = Function(u) New NodoUsuarioActiveDirectory(u)
        ObtenedorHijos = Function() group.Users
    End Sub
End Class
