Imports Sydadex.Sql

''' <summary>
''' Adds no members; as a container of its own type, definitions nest.
''' </summary>
<SDL("CATALOG DEFINITION")>
Public Interface ICatalogDefinition
    Inherits IFileDefinition, IContainer(Of ICatalogDefinition)
End Interface
