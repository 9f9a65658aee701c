Namespace Controls
''' <summary>
''' Marks the items a PaginaView accepts: single pages (PaginaViewItem) and groups of pages
''' (PaginaViewGroupItem).
''' </summary>
Public Interface IPaginaViewItem
End Interface
End Namespace
