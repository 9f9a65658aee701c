Imports ValmeZo
Imports Crono.Sql

Public Class NodoCronoObjeto : Inherits NodoCronoBase

    Public Sub New(obj As ICommonBusinessItem)
        MyBase.New(obj)

        Comandos = {}
        ' Folders keep the default AutoLeerHijos.
        If Not obj.EsCarpeta Then AutoLeerHijos = True

        ' Each child item becomes another NodoCronoObjeto, so nested items build the same node
        ' type at every level.
        ConstructorNodos = Function(ob As ICommonBusinessItem) New NodoCronoObjeto(ob)
        ' The lambda reads obj.Items each time it is invoked, not once during construction.
        ObtenedorHijos = Function() obj.Items

    End Sub


End Class
