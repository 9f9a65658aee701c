' Keeps a node's text in the current language of its business item's catalog. OnLoaded and
' OnUnloaded add and remove the refresh handler on the catalog language-changed event, so they
' should be called in pairs.
Imports ValmeZo
Imports DevExpress.Xpf.WindowsUI

Namespace Reports
    Partial Public Class NodoCronoObjetoExtendido2
        Inherits NodoICrono

        Property BusinessItem As Common.ICommonBusinessItem


        Private Sub RefreshText(cat As ICommonCatalog, newLanguage As Languages)
            If cat Is BusinessItem.Catalog Then
                Texto = BusinessItem.CurrentLocalizedName
                If AutoLeerHijos Then
                    ' Only children whose IsLoaded is false are refreshed here, recursively, and
                    ' only when AutoLeerHijos is set.
                    For Each node In Me.SubNodos(Of NodoCronoObjetoExtendido2)().Where(Function(n) Not n.IsLoaded)
                        node.RefreshText(cat, newLanguage)
                    Next
                End If
            End If
        End Sub


        Sub OnLoaded()
            AddHandler Common.ExtensionesDeCatalogos.CatalogSelectedLanguageChanged, AddressOf RefreshText

        End Sub

        Sub OnUnloaded()
            RemoveHandler Common.ExtensionesDeCatalogos.CatalogSelectedLanguageChanged, AddressOf RefreshText

        End Sub
    End Class
End Namespace
