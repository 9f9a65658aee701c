' Contract for a named environment: its data source, SQL dialect, text replacements, display
' colour and whether it is the default one.
Imports System.Collections.Generic
Imports ValmeZo
Imports Sydadex.Sql

<SDL("ENVIROMENT")>
Public Interface IEnvironment

    Property Name As String
    Property Replacements As List(Of IReplacement)
    Property Datasource As IDataSource
    Property BackgroundColor As NamedColor
    Property Dialect As SqlDialect
    Property IsDefault As Boolean
End Interface
