' Builds a serializable catalog view of a cube. The constructor fixes the default filter type,
' connection mode and authentication mode, and copies the cube's join query, source catalog name
' and connection. It then wraps each atomic query as a table and each cube item as a business
' item, both pointing back at this catalog. InitializeCatalog runs only after those lists are set.
' The other properties are plain JSON-serialized state, except User, which falls back to the local
' authentication mode when none is assigned.
Imports Sydadex.Sql

<SerializationPriority(SerializationPriorities.Medium)>
Partial Public Class CubeCatalog
    Implements ICommonCatalog

    Public Sub New(cube As Cube)
        Me.DefaultFilterTypeForColumns = FilterType.Dimension
        Me.ConnectionMode = ConnectionMode.Default
        Me.LocalAuthenticationMode = SydadexAuthenticationMode.Windows
        Me.FullJoinQuery = cube.FullJoinQuery
        Me.Name = cube.SourceCatalog.Name
        Me.DataSource = cube.Connection
        ' ToList materializes the tables once here, and setting Catalog in the initializer gives
        ' each table its owner before InitializeCatalog runs.
        Me.Tables = cube.AtomicQueries.Select(Function(aq) New CubeTable(cube, aq) With {.Catalog = Me}).Cast(Of ITable).ToList
        ' Each cube item is cast to CubeItem, so an element of another type fails here with an
        ' invalid cast. This list is also materialized once.
        Me.Items = cube.CubeItems.Select(Function(cubeItem) New CubeBusinessItem(Me, CType(cubeItem, CubeItem))).ToList
        ' Kept last so it sees the fully populated Tables and Items.
        Me.InitializeCatalog()
    End Sub

    <JsonProperty>
    Public Property Items As IEnumerable(Of IBusinessItem) Implements ICommonCatalog.Items
    <JsonProperty>
    Public Property DataSource As IDataSource Implements ICommonCatalog.DataSource
    <JsonProperty>
    Public Property Dialect As SqlDialect Implements ICommonCatalog.Dialect
    <JsonProperty>
    Public Property Guid As String Implements ICommonCatalog.Guid
    <JsonProperty>
    Public Property Name As String Implements ICommonCatalog.Name
    <JsonProperty>
    Public Property Tables As List(Of ITable) Implements ICatalog.Tables
    <JsonProperty>
    Public Property Authorizations As IEnumerable(Of IAuthorization) Implements ICatalog.Authorizations
    <JsonProperty>
    Public Property Joins As List(Of IJoin) Implements ICatalog.Joins
    <JsonProperty>
    Public Property DefaultFilterTypeForColumns As FilterType Implements ICatalog.DefaultFilterTypeForColumns
    <JsonProperty>
    Public Property TableFilter As String Implements ICatalog.TableFilter
    <JsonProperty>
    Public Property DefaultLanguage As Languages Implements ICommonCatalog.DefaultLanguage
    <JsonProperty>
    Public Property SecondaryLanguages As IEnumerable(Of Languages) Implements ICommonCatalog.SecondaryLanguages
    <JsonProperty>
    Public Property Parameters As IEnumerable(Of Parameter) Implements ICommonCatalog.Parameters
    <JsonProperty>
    Public Property DocumentationUrl As Uri Implements ICommonCatalog.DocumentationUrl
    <JsonProperty>
    Public Property DocumentationLocation As IDirectoryLocation Implements ICommonCatalog.DocumentationLocation
    <JsonProperty>
    Public Property ServerEndpoints As ServerEndpoints Implements ICommonCatalog.ServerEndpoints
    <JsonProperty>
    Public Property ConnectionMode As ConnectionMode Implements ICommonCatalog.ConnectionMode
    <JsonProperty>
    Public Property CustomConnection As IDataSource Implements ICommonCatalog.CustomConnection
    <JsonProperty>
    Public Property MakeDirectConnection As Boolean Implements ICommonCatalog.MakeDirectConnection
    <JsonProperty>
    Public Property LocalAuthenticationMode As SydadexAuthenticationMode Implements ICommonCatalog.LocalAuthenticationMode
    <JsonProperty>
    Public Property ApiEnabled As Boolean Implements ICommonCatalog.ApiEnabled
    <JsonProperty>
    Public Property ApiResourceRoot As IApiResource Implements ICatalog.ApiResourceRoot
    <JsonProperty>
    Public Property Routines As IEnumerable(Of Routine) Implements ICatalog.Routines

    Public Sub OnParametersUpdated(updatedParameters As IEnumerable(Of Parameter)) Implements ICommonCatalog.OnParametersUpdated

    End Sub

    <JsonProperty>
    Public Property User As AuthenticatedUser Implements ICommonCatalog.User
        Get
            ' An assigned user takes precedence. Otherwise the user is derived from
            ' LocalAuthenticationMode on every read, so assigning Nothing restores that fallback,
            ' which starts from Windows mode after construction.
            If _User IsNot Nothing Then
                Return _User
            Else
                Return LocalAuthenticationMode.User()
            End If
        End Get
        Set(value As AuthenticatedUser)
            _User = value
        End Set
    End Property

End Class
