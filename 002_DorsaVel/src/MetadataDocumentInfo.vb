' Summarizes a catalog's metadata by counting its business items, tables, joins and diagrams, on
' top of the base catalog and data source details.
Imports ValmeZo
Imports Sydadex.Sql
Public Class MetadataDocumentInfo : Inherits DocumentInfo

    Public Property BusinessItemsCount As Integer?
    Public Property DiagramsCount As Integer?
    Public Property TablesCount As Integer?
    Public Property JoinsCount As Integer?
    Public Sub New(cat As Common.CommonCatalog, catalogDefinition As Common.ICatalogDefinition)
        MyBase.New(catalogDefinition, cat)
        ' A Nothing catalog leaves every count as Nothing rather than zero.
        BusinessItemsCount = cat?.AllBusinessItems.Count
        TablesCount = cat?.Tables.Count
        JoinsCount = cat?.Joins.Count
        DiagramsCount = cat?.Diagrams.Count
    End Sub
End Class
