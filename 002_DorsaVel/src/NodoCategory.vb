' Folder node that groups types under one category and lists them sorted by SDLOrName.
Imports ValmeZo
Imports Crono.Sql

Public Class NodoCategory : Inherits NodoCarpeta

    Public Sub New(category As String, types As IEnumerable(Of Type))

        ' A null category falls back to the General literal.
        Texto = {category, Common.Language.Literals.General}.FirstNotNull(Of String)
        ConstructorNodos = Function(item As Type) New NodoType(item)
        ObtenedorHijos = Function() types.OrderBy(Function(t) t.SDLOrName)

    End Sub

End Class
