' Extends the generic user-properties contract, typed to EtlRecentProject, with a list of
' replacements and an application configuration.
Imports ValmeZo
Imports Sydadex.Sql

<SDL("ETL USER PROPERTIES")>
<ObsoleteName("USER PROPERTIES")>
Public Interface IEtlUserProperties
    Inherits IUserProperties(Of EtlRecentProject)
    <ObsoleteName("Variables")>
    Property Replacements As List(Of Replacement)
    Property Configuration As AppConfiguration
End Interface
