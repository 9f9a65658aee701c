Imports ValmeZo

''' <summary>
''' The node of a business item found by a search under its current name: the same node as
''' <see cref="NodoCronoObjetosBuscados"/>.
''' </summary>
Public Class NodoSydadexObjetosBuscados
    Inherits NodoCronoObjetosBuscados

    Public Sub New(obj As ICommonBusinessItem, objs As IEnumerable(Of ICommonBusinessItem))
        MyBase.New(obj, objs)
    End Sub
End Class
