Imports ValmeZo
Imports DorsaVel

Public Module ExtensionesDeCatalogDefinition

    ''' <summary>
    ''' A new query of the catalog, designed and named by the user in the query panel; Nothing
    ''' when the panel is cancelled.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function CreateNewNamedQuery(ByVal catDef As CatalogDefinition) As Query
        Dim c = catDef.ReadAllText.CronoDeserialize(Of Common.ICommonCatalog)
        Dim e As New Reports.PanelQueryPropertiesOptions(New Query(c), c, catDef.Location) With {.CatalogGuid = catDef.Guid}
        Dim q As New Reports.PanelQueryProperties(e)
        Return If(q.ShowDialog, q.Query, Nothing)
    End Function

End Module
