' Holds what a query properties panel needs: which editor view to show (Design unless changed),
' the query being edited, its catalog, and the location that catalog was read from.
Imports ValmeZo

Namespace Reports

Public Class PanelQueryPropertiesOptions
    Public Property View As VistaEditor = VistaEditor.Design
    Public Property Query As Common.Query
    Public Property Catalog As ICommonCatalog
    Public Property CatalogLocation As IReadableFileLocation
    Public Property CatalogGuid As String

    Public Sub New()
    End Sub

    Public Sub New(query As Query, cat As ICommonCatalog, catalogLocation As IReadableFileLocation)
        Me.Query = query
        Me.Catalog = cat
        Me.CatalogLocation = catalogLocation
    End Sub


    ''' <summary>
    ''' The catalog is taken from the query itself, and the catalog location stays unset.
    ''' </summary>
    Public Sub New(consulta As Query)
        Me.New(consulta, consulta.Catalog, Nothing)
    End Sub
End Class

End Namespace
