' Tree node for search results. It shows an item, expands automatically and lists only those sub
' items that include some of the found objects.
Imports ValmeZo
Imports Crono.Sql
Imports System.Windows
Imports System.Windows.Controls
Public Class NodoCronoObjetosBuscados : Inherits NodoCronoBase

    Public Sub New(obj As ICommonBusinessItem, objs As IEnumerable(Of ICommonBusinessItem))
        MyBase.New(obj)

        Comandos = {}
        AutoLeerHijos = True
        AutoExpandir = True

        ' Each child receives the same objs, so the filter holds at every level.
        ConstructorNodos = Function(o) New NodoCronoObjetosBuscados(o, objs)
        ObtenedorHijos = Function() obj.Items.EmptyIfNull.
                                        Select(Function(o) DirectCast(o, ICommonBusinessItem)).
                                        Where(Function(o) o.IncluyeAlgunObjetoDe(objs))

    End Sub


End Class
