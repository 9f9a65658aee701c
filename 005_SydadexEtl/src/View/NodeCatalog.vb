' Builds a catalog node and its business-item subtree for a table, or for one of its columns. The
' items that reference the table or column are looked up once. The catalog's children are the
' items that include any of them, and each child is a searched node that passes the same set down
' to its own children.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
    Public Class NodeCatalog
        Inherits Nodo

        Sub New(cat As ICommonCatalog, t As TableOrViewStatementInfo, col As ColumnInfo)
            Texto = cat.Name
            AutoLeerHijos = True
            AutoExpandir = True
            Icono = (Recursos.BitmapImage("/Resources/img/32x32/book_open.png"))

            Dim itemsUsed As IEnumerable(Of ICommonBusinessItem)
            ' A Nothing column means a table-level search. ToList fixes the matched set when the
            ' node is constructed.
            If col Is Nothing Then
                itemsUsed = cat.GetBusinessItemsByTable(t.CreateITable).ToList(Of ICommonBusinessItem)
            Else
                itemsUsed = cat.GetBusinessItemsByColumn(t.CreateITable, col.ColumnName).ToList(Of ICommonBusinessItem)
            End If

            ObtenedorHijos = Function()
                                 ' Every catalog item is DirectCast, so each one must implement
                                 ' ICommonBusinessItem.
                                 Dim allItems As IEnumerable(Of ICommonBusinessItem) = cat.Items.Select(Function(item) DirectCast(item, ICommonBusinessItem))
                                 Return allItems.Where(Function(item As ICommonBusinessItem) item.IncludesAnyItemOf(itemsUsed)).ToList
                             End Function
            ConstructorNodos = Function(item As ICommonBusinessItem)
                                   Return New NodeEtlSearchedBusinessItem(item, itemsUsed)
                               End Function
        End Sub
    End Class

    Public Class NodeEtlSearchedBusinessItem
        Inherits NodoSydadexObjetosBuscados

        Sub New(bi As ICommonBusinessItem, ByVal items As IEnumerable(Of ICommonBusinessItem))
            MyBase.New(bi, items)
            AutoExpandir = True
            ' The null-conditional leaves the tooltip Nothing when the item has no definition.
            ToolTip = DirectCast(bi, IBusinessItem).Definition?.SydadexSql

            ConstructorNodos = Function(item As ICommonBusinessItem)
                                   Return New NodeEtlSearchedBusinessItem(item, items)
                               End Function
        End Sub

    End Class

End Namespace
