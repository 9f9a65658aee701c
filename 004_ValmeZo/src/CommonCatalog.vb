' Holds the settings of a data catalog and prepares it for use, from tables, joins and languages
' to how it connects and authenticates. The constructor gives default connection and
' authentication modes, and the DataSource getter pushes the current Dialect onto the data source
' each time it is read. User falls back to the user of LocalAuthenticationMode when none has been
' assigned. Initialize must run after configuration: it runs catalog setup, makes sure Parameters
' is never Nothing, checks the supported version and then drops unused translations. The
' documentation members treat the catalog as the root of a documentation tree and pass the work to
' shared helpers with the catalog itself as target.
Imports Sydadex.Sql

Public Class CommonCatalog
   Implements ICommonCatalog, IInitialize

   Public Sub New()
      ' These defaults mean a catalog that never sets these two values still has a connection mode
      ' and Windows authentication.
      ConnectionMode = ConnectionMode.Default
      LocalAuthenticationMode = SydadexAuthenticationMode.Windows
   End Sub

   Public Property DefaultFilterTypeForColumns As FilterType Implements ICatalog.DefaultFilterTypeForColumns
   Public Overridable Property Name As String Implements ICatalog.Name
   Public Property [Guid] As String Implements ICatalog.Guid

   Private _DataSource As IDataSource
   Public Property DataSource As IDataSource Implements ICatalog.DataSource
      Get
         ' The dialect is copied on every read, not when the source is assigned, so a Dialect
         ' changed later still reaches the data source; with no source set, the getter simply
         ' returns Nothing.
         If _DataSource IsNot Nothing Then
            _DataSource.Dialect = Dialect
            ' The same dialect is also set on the source returned by ActualDatasource; any
            ' exception there is discarded, so the getter still returns the source.
            Try
               ExtensionesDeDataSource.ActualDatasource(_DataSource).Dialect = Dialect
            Catch ex As Exception
            End Try
         End If
         Return _DataSource
      End Get
      Set(ByVal value As IDataSource)
         _DataSource = value
      End Set
   End Property

   Public Property Tables As List(Of ITable) Implements ICatalog.Tables

   Public Property Joins As List(Of IJoin) Implements ICatalog.Joins
   Public Property Authorizations As IEnumerable(Of IAuthorization) Implements ICatalog.Authorizations

   Public Property Items As IEnumerable(Of IBusinessItem) Implements ICatalog.Items
   Public Property TableFilter As String Implements ICatalog.TableFilter

   Public Property DefaultLanguage As Languages Implements ICatalog.DefaultLanguage
   Public Property SecondaryLanguages As IEnumerable(Of Languages) Implements ICatalog.SecondaryLanguages
   Public Property Parameters As IEnumerable(Of Parameter) Implements ICatalog.Parameters
   Public Property Dialect As SqlDialect Implements ICatalog.Dialect

   Public Property DocumentationUrl As Uri Implements ICatalog.DocumentationUrl
   Public Property DocumentationLocation As IDirectoryLocation Implements ICatalog.DocumentationLocation

   Public Property ServerEndpoints As ServerEndpoints Implements ICommonCatalog.ServerEndpoints
   Public Property ConnectionMode As ConnectionMode Implements ICommonCatalog.ConnectionMode
   Public Property CustomConnection As IDataSource Implements ICommonCatalog.CustomConnection
   Public Property MakeDirectConnection As Boolean Implements ICommonCatalog.MakeDirectConnection
   Public Property LocalAuthenticationMode As SydadexAuthenticationMode Implements ICommonCatalog.LocalAuthenticationMode
   Public Property ApiEnabled As Boolean Implements ICommonCatalog.ApiEnabled
   Public Property ApiResourceRoot As IApiResource Implements ICommonCatalog.ApiResourceRoot

   Public Property Routines As IEnumerable(Of Routine) Implements ICatalog.Routines

   Private _User As AuthenticatedUser
   Public Property User As AuthenticatedUser Implements ICatalog.User
      Get
         ' An assigned user takes priority; assigning Nothing brings back the user supplied by
         ' LocalAuthenticationMode.
         Return If(_User IsNot Nothing, _User, LocalAuthenticationMode.User)
      End Get
      Set(ByVal value As AuthenticatedUser)
         _User = value
      End Set
   End Property

#Region "Inicialización"

   Public Overridable Sub Initialize() Implements IInitialize.Initialize
      Me.InitializeCatalog()
      ' Parameters becomes an empty array only after InitializeCatalog has run, so readers after
      ' Initialize can enumerate it without a null check.
      If Parameters Is Nothing Then Parameters = {}

      ' When ServerEndpoints is Nothing, the null-conditional operator passes Nothing as the
      ' minimum version instead of throwing.
      EntryAssembly.CheckSupportedVersion(ServerEndpoints?.SydadexAnalysisMinimumSupportedVersion)
      Me.DiscardNotUsedTranslations()
   End Sub

   Public Sub OnParametersUpdated(ByVal updatedParameters As IEnumerable(Of Parameter)) Implements ICatalog.OnParametersUpdated
   End Sub

#End Region

#Region "Documentacion"

   Public Sub WriteDocumentation(ByVal text As String) Implements IDocumentable.WriteDocumentation
      ' Both reading and writing pass the catalog itself as the documented object.
      Me.WriteDocumentationFor(Me, text)
   End Sub

   Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
      ' Only items that implement IDocumentableTreeItem are returned; Items must be set, because
      ' OfType on Nothing throws ArgumentNullException.
      Return Items.OfType(Of IDocumentableTreeItem)()
   End Function

   Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements IDocumentableTreeItem.DocumentationParent
      ' The catalog is the root of the documentation tree, so it has no parent.
      Return Nothing
   End Function

   Public Function IsDocumented() As Boolean Implements IDocumentable.IsDocumented
      ' The catalog counts as documented when it has its own documentation or any item in AllItems
      ' is documented; with neither, Any on an empty sequence returns False.
      If Not Me.ExistsDocumentation() Then
         Return Me.AllItems.Any(Function(item As ICommonBusinessItem) item.IsDocumented)
      End If
      Return True
   End Function

   Public Function ReadDocumentation() As String Implements IDocumentable.ReadDocumentation
      Return Me.ReadDocumentationOf(Me)
   End Function

#End Region

End Class
