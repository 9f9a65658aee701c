' Dashboard stored under SDL name REPORT with crucial serialization priority, holding its catalog,
' cube, reports, parameters, user business items, connection settings and display options.
Imports Sydadex.Sql

<SDL("REPORT")>
<SerializationPriority(SerializationPriorities.P1_Crucial)>
Public Interface IDashboard
    Inherits IDocumentableTreeItemContainer

    Property Guid As String
    ''' <summary>
    ''' EncryptionPassword is serialized in encrypted form, while Name just below is not serialized
    ''' at all.
    ''' </summary>
    <SerializeEncryptedAttrribute>
    Property EncryptionPassword As String
    <NoSerialize>
    Property Name As String
    Property IsReadOnly As Boolean
    <ObsoleteName("CatalogLocation")>
    Property CatalogDefinition As CatalogDefinition
    Property CatalogGuid As String
    Property Cube As Cube
    Property Reports As IEnumerable(Of IReportBase)
    Property Parameters As IEnumerable(Of Parameter)
    Property UserBusinessItems As IEnumerable(Of UserBusinessItem)
    Property ConnectionMode As ConnectionMode
    Property CustomConnection As IDataSource
    Property ShowCatalog As Boolean
    Property ShowSheetsInReportExplorer As Boolean
    Property ShowGlobalPredicates As Boolean
    Property FontProperties As IFontProperties
    Property AllowDataInput As Boolean
    Property DefaultChartPalete As ChartPalette
    Property Documentation As String

    ''' <summary>
    ''' ExecuteQueriesAutomatically defaults to True and, like CustomActions, is left out of the
    ''' output while it holds its default.
    ''' </summary>
    <DefaultValue(True)>
    <DontSerializeDefaultValue>
    Property ExecuteQueriesAutomatically As Boolean

    <DontSerializeDefaultValue>
    Property CustomActions As IEnumerable(Of CustomDashboardAction)
End Interface
