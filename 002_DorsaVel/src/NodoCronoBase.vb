' Base for tree nodes that show a business item, taking text, drop text, icon and tooltip from it.
' While loaded, each node listens for catalog language changes, re-reads its localized name and
' passes the change down to its sub nodes.
Imports ValmeZo
Imports Crono.Sql
Imports System.Windows

Public MustInherit Class NodoCronoBase : Inherits Nodo

    Public Property Objeto As ICommonBusinessItem

    Public Sub New(o As ICommonBusinessItem)

        MyBase.New
        Objeto = o

        Texto = o.CurrentLocalizedName
        TextoDrop = o.UsableName
        Icono = o.Icono

        Dim descripcion = o.Description
        If descripcion IsNot Nothing Then ToolTip = descripcion

        ' In testing, the handler is attached here at construction instead of on Loaded.
        If CurrentDomain.IsTesting Then OnLoaded()

    End Sub


    Private Sub ActualizarTexto(cat As ICommonCatalog, newLanguage As Languages)

        ' Language changes from other catalogs are ignored.
        If cat IsNot Objeto.Catalog Then Exit Sub
        Texto = Objeto.CurrentLocalizedName

        ' Sólo actualizamos los nodos que tengan los hijos leídos
        If AutoLeerHijos Then
            For Each node In SubNodos(Of NodoCronoBase)().Where(Function(n) Not n.IsLoaded)
                node.ActualizarTexto(cat, newLanguage)
            Next
        End If

    End Sub

    Private Sub OnLoaded() Handles Me.Loaded
        AddHandler CatalogSelectedLanguageChanged, AddressOf ActualizarTexto
    End Sub

    Private Sub OnUnloaded() Handles Me.Unloaded
        RemoveHandler CatalogSelectedLanguageChanged, AddressOf ActualizarTexto
    End Sub


End Class
