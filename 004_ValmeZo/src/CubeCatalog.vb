Imports Sydadex.Sql

<SerializationPriority(SerializationPriorities.Low)>
Partial Public Class CubeCatalog
    Implements ICommonCatalog

    ''' <summary>
    ''' The cube and its SourceCatalog must not be Nothing, since both are dereferenced here.
    ''' Both lists are built once, so later changes to the cube's queries or items do not reach
    ''' this catalog.
    ''' </summary>
    Public Sub New(cube As Cube)
        Me.DefaultFilterTypeForColumns = FilterType.RowOnly
        Me.ConnectionMode = ConnectionMode.Default
        ' Windows is the default source for the User fallback.
        Me.LocalAuthenticationMode = SydadexAuthenticationMode.Windows
        Me.FullJoinQuery = cube.FullJoinQuery
        Me.Name = cube.SourceCatalog.Name
        Me.DataSource = cube.Connection
        ' Each atomic query becomes one table, in the same order, with its Catalog pointing
        ' back to this instance. The cast hands the interface list to the ICatalog.Tables
        ' property.
        Me.Tables = cube.AtomicQueries.Select(Function(aq As IAtomicQuery) New CubeTable(cube, aq) With {.Catalog = Me}).Cast(Of ITable).ToList
        ' CType throws InvalidCastException if any cube item is an ICubeItem but not a
        ' CubeItem.
        Me.Items = cube.CubeItems.Select(Function(ci As ICubeItem) New CubeBusinessItem(Me, CType(ci, CubeItem))).ToList
        ' Called only after every property above is assigned, so Tables, Items, Name and
        ' DataSource already hold the cube's values when it runs.
        Me.InitializeCatalog()
    End Sub

    Public Property Items As IEnumerable(Of IBusinessItem) Implements ICatalog.Items
    Public Property DataSource As IDataSource Implements ICatalog.DataSource
    Public Property Dialect As SqlDialect
    Public Property Guid As String
    Public Property Name As String Implements ICatalog.Name
    Public Property Tables As List(Of ITable) Implements ICatalog.Tables
    Public Property Authorizations As IEnumerable(Of IAuthorization) Implements ICatalog.Authorizations
    Public Property Joins As List(Of IJoin) Implements ICatalog.Joins
    Public Property DefaultFilterTypeForColumns As FilterType Implements ICatalog.DefaultFilterTypeForColumns
    Public Property TableFilter As String Implements ICatalog.TableFilter
    Public Property DefaultLanguage As Languages Implements ICatalog.DefaultLanguage
    Public Property SecondaryLanguages As IEnumerable(Of Languages) Implements ICatalog.SecondaryLanguages
    Public Property Parameters As IEnumerable(Of Parameter) Implements ICatalog.Parameters
    Public Sub OnParametersUpdated(updatedParameters As IEnumerable(Of Parameter)) Implements ICommonCatalog.OnParametersUpdated
    End Sub

    Public Property DocumentationUrl As Uri Implements ICommonCatalog.DocumentationUrl
    Public Sub WriteDocumentation(text As String) Implements IDocumentable.WriteDocumentation
        Throw New NotImplementedException()
    End Sub

    Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
        Throw New NotImplementedException()
    End Function

    Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements IDocumentableTreeItem.DocumentationParent
        Throw New NotImplementedException()
    End Function

    Public Function IsDocumented() As Boolean Implements IDocumentable.IsDocumented
        Throw New NotImplementedException()
    End Function

    Public Function ReadDocumentation() As String Implements IDocumentable.ReadDocumentation
        Throw New NotImplementedException()
    End Function

    Public Property DocumentationLocation As IDirectoryLocation Implements ICommonCatalog.DocumentationLocation
    Public Property ServerEndpoints As ServerEndpoints Implements ICommonCatalog.ServerEndpoints
    Public Property ConnectionMode As ConnectionMode Implements ICommonCatalog.ConnectionMode
    Public Property CustomConnection As IDataSource Implements ICommonCatalog.CustomConnection
    Public Property MakeDirectConnection As Boolean Implements ICommonCatalog.MakeDirectConnection

    Private _User As AuthenticatedUser
    Public Property User As AuthenticatedUser Implements ICommonCatalog.User
        Get
            ' Reading gives the explicitly set user, or else the user of
            ' LocalAuthenticationMode. Setting Nothing brings back that fallback instead of
            ' leaving no user.
            Return If(Me._User, Me.LocalAuthenticationMode.User)
        End Get
        Set(value As AuthenticatedUser)
            Me._User = value
        End Set
    End Property

    Public Property LocalAuthenticationMode As SydadexAuthenticationMode Implements ICommonCatalog.LocalAuthenticationMode
    Public Property ApiEnabled As Boolean Implements ICommonCatalog.ApiEnabled
    Public Property ApiResourceRoot As IApiResource Implements ICommonCatalog.ApiResourceRoot
    Public Property Routines As IEnumerable(Of Routine) Implements ICatalog.Routines
End Class
