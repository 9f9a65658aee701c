' Folder node that lists every item of a catalog as a NodoCronoObjeto.
Imports ValmeZo
Imports Crono.Sql

Public Class NodoCronoObjetos : Inherits NodoCarpeta

    Public Sub New(catalogo As ICommonCatalog)

        Texto = Common.Language.Literals.Objects
        ConstructorNodos = Function(ob As ICommonBusinessItem) New NodoCronoObjeto(ob)
        ObtenedorHijos = Function() catalogo.Items

    End Sub

End Class
