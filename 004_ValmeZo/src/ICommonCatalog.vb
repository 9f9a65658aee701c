Imports Sydadex.Sql

''' <summary>
''' Catalog as the engine and the reports use it: the model (ICatalog) plus how it is reached
''' (direct connection, server endpoints, local authentication).
''' </summary>
<SDL("CATALOG")>
Public Interface ICommonCatalog
    Inherits ICatalog

    Property ServerEndpoints As ServerEndpoints
    Property ConnectionMode As ConnectionMode
    Property CustomConnection As IDataSource
    Property MakeDirectConnection As Boolean
    Property LocalAuthenticationMode As SydadexAuthenticationMode
    Property ApiEnabled As Boolean
End Interface
