' Holds a document made of reports, parameters, user business items and a catalog, and reads and
' saves that document. The catalog is loaded lazily on first use of Catalogo, taken from the Cube
' when there is one or else deserialized from the CatalogDefinition text. Each load pushes the
' catalog to the user items, parameters, reports, panel queries and connection settings.
' Initialization must load the catalog before InitializeChildren links the reports. Saving writes
' to a file location, encrypted when a password is set, or posts to a save URL. Abrir and
' AbrirAsync open documents, and AbrirAsync shares one static flag and counter across all
' instances under a lock.
Imports Sydadex.Sql
Imports System.IO
Imports System.Threading
<Image(Images16.Document)>
Partial Public Class Dashboard
    Implements ISaveableAs, ISaveableWithoutSaveLocation, ICustomSaveable, Sql.IInitialize, IDashboard,
                Sql.IContainer(Of IReportBase), IParameterDependent, ICatalogLoader

    Public Shared ReadOnly Extension As FileExtensions = FileExtensions.rep

    ''' <summary>
    ''' Shared by every dashboard. The shared constructor sets it to True, and AbrirAsync lowers it
    ''' while any asynchronous open is running.
    ''' </summary>
    Public Shared EjecutarAlInicializar As Boolean
    Private Shared ReadOnly OpeningLock As New Object
    ''' <summary>
    ''' Counts AbrirAsync calls still running and is changed only under OpeningLock. With two opens,
    ''' the count goes 1 then 2 with the flag False; when the first ends it is 1 and the flag stays
    ''' False; only when the second ends at 0 does the flag return to True.
    ''' </summary>
    Private Shared OpensUnderWay As Integer

    Shared Sub New()
        EjecutarAlInicializar = True
    End Sub

    Public ReadOnly Property FileExtension As FileExtensions Implements ISaveableAs.FileExtension
        Get
            Return Extension
        End Get
    End Property

    ''' <summary>
    ''' Each instance gets a fresh value from Maths.CreateGuid(8). RenewGuid replaces it, and
    ''' CreateReportDefinition copies it into new definitions.
    ''' </summary>
    Property Guid As String = Maths.CreateGuid(8) Implements IDashboard.Guid, IArtifactBase.Guid

    Property EncryptionPassword As String Implements IDashboard.EncryptionPassword

    Property IsReadOnly As Boolean Implements IDashboard.IsReadOnly

    Property ExecuteQueriesAutomatically As Boolean = True Implements IDashboard.ExecuteQueriesAutomatically

    Property FontProperties As IFontProperties Implements IDashboard.FontProperties

    Public Property AllowDataInput As Boolean Implements IDashboard.AllowDataInput
        Get
            Return _AdmiteDataInput
        End Get
        Set(value As Boolean)
            _AdmiteDataInput = value
        End Set
    End Property
    Private _AdmiteDataInput As Boolean

    Property Documentation As String Implements IDashboard.Documentation

    Property CustomActions As IEnumerable(Of CustomDashboardAction) Implements IDashboard.CustomActions

    Property DefaultChartPalete As ChartPalette = ChartPalette.Office Implements IDashboard.DefaultChartPalete

    Property CatalogDefinition As CatalogDefinition Implements IDashboard.CatalogDefinition
        Get
            Return _CatalogDefinition
        End Get
        Set(value As CatalogDefinition)
            ' The catalog is reloaded only if one is already loaded and the serialized text
            ' differs, so an equal definition in a new object causes no reload. If value is
            ' Nothing, the null-conditional yields no Boolean and the If treats it as false, so
            ' clearing the definition does not reload. When nothing is loaded yet, the value is
            ' just stored for the lazy load.
            Dim doReloadCatalog As Boolean
            If Catalog IsNot Nothing Then
                If Not value?.SydadexSerialize.IsEqual(_CatalogDefinition?.SydadexSerialize) Then
                    doReloadCatalog = True
                End If
            End If
            _CatalogDefinition = value
            If doReloadCatalog Then Me.ReloadCatalog()
        End Set
    End Property
    Private _CatalogDefinition As CatalogDefinition

    Property CatalogGuid As String Implements IDashboard.CatalogGuid
        Get
            ' While a catalog is loaded, the loaded catalog's Guid is reported and the stored
            ' value is ignored. The field Catalog is tested rather than Catalogo, so reading this
            ' never starts a load.
            If Catalog IsNot Nothing Then
                Return Catalogo?.Guid
            Else
                Return _CatalogGuid
            End If
        End Get
        Set(value As String)
            _CatalogGuid = value
        End Set
    End Property
    Private _CatalogGuid As String

    ''' <summary>
    ''' Only ever increases, so each CreateReport call on this instance gets the next number.
    ''' </summary>
    Dim NumReports As Integer = 0

    Property Cube As Cube Implements IDashboard.Cube

    Public Property Nombre As String Implements IDashboard.Name, IArtifactBase.Name
        Get
            ' Derived from ReportDefinition only; the setter below discards any value.
            Return If(ReportDefinition IsNot Nothing, ReportDefinition.NameWithoutOrderString, Language.Literals.NewDocument)
        End Get
        Set(value As String)
        End Set
    End Property

    Public Event LocationChanged As EventHandler Implements ISaveableAs.LocationChanged

    Private Property SaveLocation As IFileLocation Implements ISaveableAs.SaveLocation, ISaveable.SaveLocation
        Get
            ' Gives a location only when the definition's location is an IFileLocation; other
            ' readable locations give Nothing.
            Return TryCast(ReportDefinition?.Location, IFileLocation)
        End Get
        Set(value As IFileLocation)
            ' Replaces the whole ReportDefinition with a fresh one, which raises LocationChanged
            ' through that property's setter.
            ReportDefinition = CreateReportDefinition(value)
        End Set
    End Property

    Friend Function CreateReportDefinition(location As IFileLocation) As ReportDefinition
        ' With a Nothing location, the definition carries only this dashboard's Guid; its
        ' location, file name and name stay Nothing.
        Return New ReportDefinition With {
                .Location = location,
                .Guid = Guid,
                .FileName = location?.FileName,
                .Name = location?.FileNameWithoutExtension
            }
    End Function

    Private ReadOnly Property ReadLocation As IReadableFileLocation Implements ISaveableWithoutSaveLocation.ReadLocation
        Get
            Return ReportDefinition?.Location
        End Get
    End Property

    Public Property ReportDefinition As ReportDefinition
        Get
            Return _ReportDefinition
        End Get
        Set(value As ReportDefinition)
            _ReportDefinition = value
            ' Raised on every assignment, even when the same definition is set again.
            RaiseEvent LocationChanged(Me, EventArgs.Empty)
        End Set
    End Property
    Private _ReportDefinition As ReportDefinition

    Public Property Reports As IEnumerable(Of IReportBase) Implements IDashboard.Reports, Sql.IContainer(Of IReportBase).Items

    Public ReadOnly Property ActualReports As IEnumerable(Of Report)
        Get
            Return Me.Reports.ActualReports
        End Get
    End Property

    Public Function CreateReport() As Report
        ' The report is created and named but not added to Reports; the third call on an instance,
        ' for example, formats the ReportParameter literal with 3.
        NumReports += 1
        Return New Report(Me) With {.Name = String.Format(Language.Literals.ReportParameter, NumReports)}
    End Function

    Public Function NewReport() As Report
        Dim rep As Report = CreateReport()
        ' Builds a new sequence rather than changing the old one, treating a Nothing Reports as
        ' empty. The DirectCast gives the one-element array the IEnumerable(Of IReportBase) type
        ' that Concat needs.
        Me.Reports = Me.Reports.EmptyIfNull().Concat(DirectCast({rep}, IEnumerable(Of IReportBase)))
        Return rep
    End Function

    Public Sub New()
        ' The parameterless form leaves the dashboard uninitialized, so Initialize or
        ' ForceInitialization later loads the catalog and links the children.
        MyClass.New(False)
    End Sub

    Private Sub New(initialized As Boolean)
        _IsInitialized = initialized
    End Sub

    Public Sub New(catalog As CatalogDefinition)
        ' The catalog and cube constructors start out marked initialized, so
        ' InicializarDespuesDeAbrir does nothing for them. Their catalog is loaded on first access
        ' to Catalogo, and since no catalog is loaded yet, the CatalogDefinition setter does not
        ' reload.
        Me.New(True)
        Me.CatalogDefinition = catalog
    End Sub

    Public Sub New(catalog As IFileLocation)
        MyClass.New(New CatalogDefinition(catalog))
    End Sub

    Public Sub New(catalogo As FileInfo)
        MyClass.New(catalogo.ToFileLocation())
    End Sub

    Public Sub New(cube As Cube)
        Me.New(True)
        Me.Cube = cube
    End Sub

    Public Event CatalogUpdated As EventHandler

    Private Property CatalogString As String Implements ICatalogLoader.CatalogString

    Private Property UserCatalog As String Implements ICatalogLoader.UserCatalog

    Private Sub ReadCatalogString() Implements ICatalogLoader.ReadCatalogString
        ' Caches the raw text and clears the flag, so the next LoadCatalog deserializes this text
        ' without reading the source again.
        CatalogString = Me.CatalogDefinition.ReadAllText()
        ShouldReadCatalogString = False
    End Sub

    Private Sub PerformLoadTask() Implements ICatalogLoader.PerformLoadTask
        ' Reading Catalogo triggers the lazy load with error handling; the value itself is
        ' discarded.
        Dim lcat = Me.Catalogo
    End Sub

    Private Sub OnCatalogUpdated() Implements ICatalogLoader.OnCatalogUpdated
        RaiseEvent CatalogUpdated(Me, EventArgs.Empty)
    End Sub

    Public Sub OnReloadIfNeededError() Implements ICatalogLoader.OnReloadIfNeededError
        ' Forces the next LoadCatalog to read the catalog source again instead of reusing cached
        ' text.
        ShouldReadCatalogString = True
    End Sub

    Private Property Catalog As ICommonCatalog Implements ICatalogLoader.Catalog
        Get
            Return __LoadedCatalog
        End Get
        Set(value As ICommonCatalog)
            __LoadedCatalog = value
        End Set
    End Property
    Private __LoadedCatalog As ICommonCatalog

    Private Sub SetLoadedCatalog(cat As ICommonCatalog)
        ' A Nothing catalog only clears the field. Otherwise unauthorized business items are
        ' removed first, and the user name is recorded as an empty string when the catalog has no
        ' user.
        Me.Catalog = cat
        If cat IsNot Nothing Then
            Me.Catalog.RemoveUnauthorizedBusinessItems()
            Me.UserCatalog = (cat.User?.Username).EmptyIfNull()
        End If
    End Sub

    Private ShouldReadCatalogString As Boolean = True

    ''' <summary>
    ''' Catalog is cleared first, so a failed load leaves no stale catalog. A Cube takes precedence
    ''' over CatalogDefinition, and with neither, Catalog stays Nothing without an error.
    ''' ShouldReadCatalogString is set back to True after deserializing, so each later load rereads
    ''' the source unless ReadCatalogString runs in between. Any failure is wrapped in
    ''' ReadingCatalogException with the definition's location and file name. The Finally block
    ''' still updates children if a catalog was set before the failure.
    ''' </summary>
    Private Sub LoadCatalog()
        Sql.SessionInformation.Add("LoadCatalog", Sub()
                                                      Try
                                                          Catalog = Nothing
                                                          If Cube IsNot Nothing Then
                                                              SetLoadedCatalog(New CubeCatalog(Cube))
                                                          ElseIf CatalogDefinition IsNot Nothing Then
                                                              If ShouldReadCatalogString Then ReadCatalogString()
                                                              Sql.SessionInformation.Add("Deserialize catalog", Sub()
                                                                                                                    SetLoadedCatalog(CatalogString.SydadexDeserialize(Of ICommonCatalog)())
                                                                                                                End Sub)
                                                              ShouldReadCatalogString = True
                                                          End If
                                                      Catch ex As Exception
                                                          Throw New ReadingCatalogException(ex, Me.CatalogDefinition?.Location, Me.CatalogDefinition?.FileName)
                                                      Finally
                                                          If Catalog IsNot Nothing Then UpdateCatalogOnChildren()
                                                      End Try
                                                  End Sub)
    End Sub

    Private Sub HandleCatalogLoadingErrors(ex As Exception)
        ' Runs before the definition is captured, so only a change made by an
        ' ImposibleAccederCatalogo handler counts as a new catalog.
        ExtensionesDeCatalogLoader.ReloadCatalogIfNeeded(Me)
        Dim startCatalog = CatalogDefinition
        Dim efa As New DashboardCatalogErrorEventArgs(Me, ex)
        RaiseEvent ImposibleAccederCatalogo(efa)
        ' If the handlers left the same Localizator, the error is passed on, wrapped in
        ' UserAcceptedException when a handler marked it Handled. If they pointed to a different
        ' catalog, loading is retried, and a failing retry comes back here.
        If startCatalog?.Localizator = CatalogDefinition.Localizator Then
            If efa.Handled Then
                Throw New UserAcceptedException(ex)
            Else
                Throw ex
            End If
        Else
            LoadCatalogHandlingErrors()
        End If
    End Sub

    Private Sub LoadCatalogHandlingErrors()
        Try
            LoadCatalog()
        Catch ex As Exception
            HandleCatalogLoadingErrors(ex)
        End Try
    End Sub

    Private Sub UpdateCatalogOnChildren()
        ' The entry returned here has its EndTime set once every step below has finished.
        Dim st = Sql.SessionInformation.Add("UpdateCatalogOnChildren")
        ' User items are put into the catalog before anything else, so reports and panels updated
        ' afterwards already see them.
        EnsureUserBusinessItemsInCatalog()
        ' Only catalog parameters not yet present are added, so existing dashboard parameters are
        ' kept.
        Parameters = Parameters.ConcatOnlyNews(Catalog?.Parameters.EmptyIfNull)
        ActualReports.ForEach(Sub(report) report.UpdateCatalogOnChildren())
        UpdatePanelsCatalog()
        UpdateDataSourceAlternativo()
        st.EndTime = DateTime.Now
    End Sub

    Private Sub UpdatePanelsCatalog()
        ' The query list is built before Parallel.ForEach, so the panel enumeration itself does
        ' not run on several threads.
        Dim consultas = AllPanels.Select(Function(p) p.Consulta).SkipNulls.ToList
        Sql.SessionInformation.Add("UpdatePanelsCatalog", Sub()
                                                              Parallel.ForEach(consultas, Sub(q) q.UpdateCatalog())
                                                          End Sub)
    End Sub

    Private Sub EnsureUserBusinessItemsInCatalog()
        If Me.UserBusinessItems.IsNotNullOrEmpty AndAlso Catalog IsNot Nothing Then
            ' The container is added only once, and Items is replaced with a new list instead of
            ' being changed in place.
            If Not Catalog.Items.Contains(UserBusinessItemsContainer) Then
                Catalog.Items = Catalog.Items.ConcatOne(UserBusinessItemsContainer).ToList
            End If
            ' Every nested user item bound to a different catalog, or to none, is rebound to the
            ' current one.
            UserBusinessItems.SelectMany(Function(item) item.AllBusinessItems).ToList.Where(Function(item) item.Catalog IsNot Catalog).ForEach(Sub(bi As UserBusinessItem) bi.SetCatalog(Catalog))
        End If
    End Sub

    Public Property Catalogo As ICommonCatalog
        Get
            ' Loads with error handling on first use; the result is still Nothing when there is
            ' neither a cube nor a catalog definition.
            If Me.Catalog Is Nothing Then LoadCatalogHandlingErrors()
            Return Catalog
        End Get
        Set(value As ICommonCatalog)
            ' Setting the instance already loaded does nothing. Otherwise the new catalog is
            ' propagated, and an uninitialized dashboard also gets its children linked and becomes
            ' initialized.
            If value Is Me.Catalog Then Return
            SetLoadedCatalog(value)
            UpdateCatalogOnChildren()
            If Not _IsInitialized Then
                InitializeChildren()
            End If
        End Set
    End Property

    Public ReadOnly Property EsCatalogoRemoto As Boolean
        Get
            ' Counts any location other than a FileLocation as remote.
            Return Not TypeOf CatalogDefinition.Location Is FileLocation
        End Get
    End Property

    ReadOnly Property ExecutedQueries As Integer
        Get
            ' Sums the requests of every panel in every report.
            Return AllPanels.SelectMany(Function(panel) panel.SydadexSqlRequests).Count
        End Get
    End Property

    Public Property ConnectionMode As ConnectionMode Implements IDashboard.ConnectionMode
        Get
            Return _ConnectionMode
        End Get
        Set(value As ConnectionMode)
            _ConnectionMode = value
            ' Applied at once only if a catalog is loaded; otherwise UpdateCatalogOnChildren
            ' applies it after the next load.
            UpdateDataSourceAlternativo()
        End Set
    End Property
    Private _ConnectionMode As ConnectionMode = Common.ConnectionMode.Default

    Public Property CustomConnection As Sql.IDataSource Implements IDashboard.CustomConnection
        Get
            Return _CustomConnection
        End Get
        Set(value As Sql.IDataSource)
            _CustomConnection = value
            UpdateDataSourceAlternativo()
        End Set
    End Property
    Private _CustomConnection As Sql.IDataSource

    Function DataSourceActivo() As Sql.IDataSource
        ' Goes through Catalogo, so calling this can load the catalog.
        Return Me.Catalogo?.ActiveDataSource
    End Function

    Public ReadOnly Property Contenido As IEnumerable(Of ICommonBusinessItem)
        Get
            ' Also loads the catalog on demand; the result is Nothing when none can be loaded.
            If Me.Catalogo IsNot Nothing Then
                Return Me.Catalogo.Items
            End If
            Return Nothing
        End Get
    End Property

    Public Shared Function Abrir(reportDefinition As ReportDefinition) As Dashboard
        Dim rep As Dashboard = Nothing
        ' The lambda stores the result of ReadDocument in rep, which is returned unchanged.
        Sql.SessionInformation.Add("ReadDocument", Sub()
                                                       rep = reportDefinition.ReadDocument
                                                   End Sub)
        Return rep
    End Function

    Public Shared Async Function AbrirAsync(reportDefinition As ReportDefinition, token As CancellationToken) As Task(Of Dashboard)
        ' This shared flag affects every dashboard while a document opens on a worker
        ' thread. It is set back to True when the last open under way ends, also when it is
        ' cancelled or fails.
        SyncLock OpeningLock
            OpensUnderWay += 1
            EjecutarAlInicializar = False
        End SyncLock
        Dim report As Dashboard
        Try
            report = Await Task.Run(Function() [Dashboard].Abrir(reportDefinition))
        Finally
            SyncLock OpeningLock
                OpensUnderWay -= 1
                EjecutarAlInicializar = OpensUnderWay = 0
            End SyncLock
        End Try
        ' Cancellation is checked only after reading has finished; a cancelled open discards the
        ' read dashboard and throws. The pending panels are executed only when there is exactly
        ' one report.
        If Not token.IsCancellationRequested Then
            If report.ActualReports.Count = 1 Then
                report.ActualReports.Single.ExecutePendingPanels()
            End If
            Return report
        Else
            Throw New Sql.SydadexException(Language.Literals.DashboardOpeningDiscarded)
        End If
    End Function

    ''' <summary>
    ''' Shared, so one handler receives catalog errors from every dashboard; the arguments identify
    ''' which one.
    ''' </summary>
    Public Shared Event ImposibleAccederCatalogo(e As DashboardCatalogErrorEventArgs)

    Friend ReadOnly Property IsInitialized As Boolean
        Get
            Return _IsInitialized
        End Get
    End Property
    Private _IsInitialized As Boolean

    Public Overridable Function HasToInitialize() As Boolean
        ' The base class always allows initialization; derived classes can override this to skip
        ' it.
        Return True
    End Function

    Public Sub Initialize() Implements Sql.IInitialize.Initialize
        ' Catalog load errors are ignored on this path, so the dashboard becomes initialized even
        ' without a catalog.
        If HasToInitialize() Then
            InicializarDespuesDeAbrir()
        End If
    End Sub

    Friend Sub ForceInitialization()
        ' Unlike Initialize, this routes catalog errors through HandleCatalogLoadingErrors, so
        ' they are rethrown unless a handler switches to a catalog that loads.
        If Not IsInitialized Then InicializarDespuesDeAbrir(True)
    End Sub

    ''' <summary>
    ''' Reports, and through them their sheets and panels, are linked to this dashboard; from then
    ''' on the dashboard counts as initialized.
    ''' </summary>
    Private Sub InitializeChildren()
        Me.Reports.Initialize(Me)
        _IsInitialized = True
    End Sub

    Private Sub InicializarDespuesDeAbrir(Optional handleCatalogErrors As Boolean = False)
        If Not _IsInitialized Then
            Sql.SessionInformation.Add("InicializarDespuesDeAbrir",
                                       Sub()
                                           ' The cube is initialized before loading, because
                                           ' LoadCatalog builds the CubeCatalog from it.
                                           Cube?.Initialize()
                                           Try
                                               LoadCatalog()
                                           Catch ex As Exception
                                               ' When errors are not handled, the exception is
                                               ' discarded and initialization continues.
                                               If handleCatalogErrors Then HandleCatalogLoadingErrors(ex)
                                           End Try
                                           ' A missing catalog, for example one with neither cube
                                           ' nor definition, counts as an error when handling is
                                           ' requested. It is skipped when a retry inside
                                           ' HandleCatalogLoadingErrors has already loaded one.
                                           If Catalog Is Nothing AndAlso handleCatalogErrors Then HandleCatalogLoadingErrors(New Sql.SydadexException(Language.Literals.ThisReportDoesNotHasCatalogSpecifyTheCatalogInOrderToUseTheReport))
                                           ' Runs after the catalog step whatever its outcome, so
                                           ' reports are linked and the dashboard is marked
                                           ' initialized.
                                           Sql.SessionInformation.Add("InitializeChildren", Sub() InitializeChildren())
                                       End Sub)
        End If
    End Sub

    Public Property ShowGlobalPredicates As Boolean Implements IDashboard.ShowGlobalPredicates
        Get
            Return _MostrarFiltrosGlobales
        End Get
        Set(value As Boolean)
            _MostrarFiltrosGlobales = value
        End Set
    End Property
    Private _MostrarFiltrosGlobales As Boolean = True

    Property ShowCatalog As Boolean = True Implements IDashboard.ShowCatalog

    Property ShowSheetsInReportExplorer As Boolean Implements IDashboard.ShowSheetsInReportExplorer

    Public Sub UpdateDataSourceAlternativo()
        ' Tests the field, not Catalogo, so this never starts a load.
        If Me.Catalog IsNot Nothing Then
            Catalogo.ConnectionMode = ConnectionMode
            Catalogo.CustomConnection = CustomConnection
        End If
    End Sub

    Public ReadOnly Property FirstReport As Report
        Get
            Return ActualReports.FirstOrDefault
        End Get
    End Property

    Public ReadOnly Property AllPanels As IEnumerable(Of DataPanel)
        Get
            Return ActualReports.SelectMany(Function(r) r.Panels)
        End Get
    End Property

    ''' <summary>
    ''' Starts as an empty array, not Nothing, so Concat and ConcatOnlyNews can be used without a
    ''' null check.
    ''' </summary>
    Public Property Parameters As IEnumerable(Of Parameter) = {} Implements IDashboard.Parameters, IParameterDependent.Parameters

    Public Function AllUserBusinessItems() As List(Of UserBusinessItem)
        ' Flattens the top-level items and their nested Items recursively into one list.
        Return NotNullUserBusinessItems.AllRecursive(Of UserBusinessItem)(Function(bi As ICommonBusinessItem) bi.Items).ToList
    End Function

    ''' <summary>
    ''' One container per dashboard; its Items are the top-level user items, and the container
    ''' itself is inserted into the catalog's items.
    ''' </summary>
    Friend UserBusinessItemsContainer As New UserBusinessItem With {.Name = Language.Literals.UserItems, .Guid = "UserBusinessItemsFolder"}

    Property UserBusinessItems As IEnumerable(Of UserBusinessItem) Implements IDashboard.UserBusinessItems
        Get
            Return UserBusinessItemsContainer.Items
        End Get
        Set(value As IEnumerable(Of UserBusinessItem))
            UserBusinessItemsContainer.Items = value.ToList
            ' Each item is linked back to this dashboard before the container is put into the
            ' catalog.
            UserBusinessItemsContainer.Items.EmptyIfNull.ForEach(Sub(item As UserBusinessItem) item.Dashboard = Me)
            OnUserBusinessItemsChanges()
        End Set
    End Property

    Sub OnUserBusinessItemsChanges()
        EnsureUserBusinessItemsInCatalog()
    End Sub

    Private Function NotNullUserBusinessItems() As IEnumerable(Of UserBusinessItem)
        If UserBusinessItems.IsNullOrEmpty Then
            Return {}
        Else
            Return UserBusinessItems
        End If
    End Function

    Sub AddUserBusinessItem(o As UserBusinessItem)
        Me.UserBusinessItems = NotNullUserBusinessItems.Concat({o})
    End Sub

    Sub InsertUserBusinessItem(o As UserBusinessItem, posicion As UserBusinessItem)
        Dim lista = NotNullUserBusinessItems.ToList
        ' Inserts just after posicion. If posicion is not in the list, IndexOf gives -1, so the
        ' item goes to index 0, at the front.
        lista.Insert(lista.IndexOf(posicion) + 1, o)
        Me.UserBusinessItems = lista
    End Sub

    Public Sub RemoveIfExistsUserBusinessItem(userBusinessItem As UserBusinessItem)
        ' Top-level items are removed through the setter, which links the items and checks the
        ' catalog again. Nested items are removed only from the first parent whose Items contains
        ' them, by replacing that parent's list.
        If AllUserBusinessItems.Contains(userBusinessItem) Then
            If UserBusinessItems.Contains(userBusinessItem) Then
                UserBusinessItems = UserBusinessItems.Except({userBusinessItem})
            Else
                For Each ubi In AllUserBusinessItems
                    If ubi.Items?.Contains(userBusinessItem) Then
                        ubi.Items = ubi.Items.Where(Function(i) i IsNot userBusinessItem).ToList
                        Exit For
                    End If
                Next
            End If
        End If

    End Sub

    Friend Sub OnParametersUpdated(updatedParameters As IEnumerable(Of Parameter))

        For Each report In Me.ActualReports
            ' A report that uses any updated parameter drops its cached column expression
            ' information and changes its remembered seed; other reports keep theirs.
            If report.ParametersUsed.Any(Function(param) updatedParameters.Contains(param)) Then
                report.ForgetColumnExpresionsInformation()
                report.ChangeRememberSydadexSqlSeed()
            End If
        Next

    End Sub

    Private Sub IParameterDependent_OnParametersUpdated(updatedParameters As IEnumerable(Of Parameter)) Implements IParameterDependent.OnParametersUpdated
        Me.OnParametersUpdated(updatedParameters)
    End Sub

    Friend Function GetParameter(variableName As String) As Parameter
        ' Matches "@" plus ParamKey against variableName with EsEquivalente, so the key Year
        ' matches @Year.
        Dim p = Me.Parameters.FirstOrDefault(Function(p0) ("@" & p0.ParamKey).EsEquivalente(variableName))
        If p IsNot Nothing Then
            Return p
        Else
            ' Falls back to the catalog's parameters, which can load the catalog. A parameter
            ' found there is added to the dashboard's Parameters, so later lookups find it without
            ' the catalog.
            p = Catalogo.Parameters.FirstOrDefault(Function(p0) ("@" & p0.ParamKey).EsEquivalente(variableName))
            If p IsNot Nothing Then
                Me.Parameters = Parameters.Concat({p})
                Return p
            End If
        End If
        Return Nothing
    End Function

    Public Function FileContent() As String Implements ISaveable.FileContent

        Try
            ' Any serialization failure surfaces as a SydadexException with the
            ' CouldNotGenerateTheDashboardContent literal.
            Return Me.SydadexSerialize
        Catch ex As Exception
            Throw New Sql.SydadexException(Language.Literals.CouldNotGenerateTheDashboardContent)
        End Try
    End Function

#Region "ISaveable"

    Public Sub OnBeforeSave() Implements ISaveable.OnBeforeSave

    End Sub

    Public Sub OnAfterSave() Implements ISaveable.OnAfterSave

    End Sub

    Public Function CanSave() As Boolean Implements ICustomSaveable.CanSave
        ' Mirrors the branches of CustomSave, so it is false exactly when CustomSave would throw
        ' NotImplementedException.
        Return Me.SaveLocation IsNot Nothing OrElse Me.ReportDefinition?.SaveUrl IsNot Nothing
    End Function

    Public Sub CustomSave() Implements ICustomSaveable.CustomSave
        Dim data = Me.FileContent()
        Dim saveUrl = Me.ReportDefinition?.SaveUrl
        ' A file location takes precedence over a save URL. Encryption applies only to file saves;
        ' the URL branch posts the plain content as JSON, together with the report name and its
        ' parent's full path.
        If SaveLocation IsNot Nothing Then
            If EncryptionPassword.IsNotNullOrEmpty Then
                data = data.EncryptWithYamlHeader(EncryptionPassword)
            End If
            SaveLocation.WriteText(data)
        ElseIf saveUrl IsNot Nothing Then
            Dim report = Me.ReportDefinition
            Dim rd = New SaveAnalysisReport With {.Report = data, .Name = report.Name, .Path = report.Parent?.FullPath}
            saveUrl.HttpPost(rd.SydadexSerialize(), MimeType.json, Nothing)
        Else
            Throw New NotImplementedException
        End If
    End Sub

#End Region

#Region "IDocumentación"

    Public Function IsDocumented() As Boolean Implements IDocumentable.IsDocumented
        ' True if the dashboard has its own text or if any of its reports is documented.
        Return Documentation.IsNotNullOrEmpty OrElse Me.AllReportsBase.Any(Function(rep) rep.IsDocumented)
    End Function

    Public Function ReadDocumentation() As String Implements IDocumentable.ReadDocumentation
        Return Documentation
    End Function

    Public Sub WriteDocumentation(text As String) Implements IDocumentable.WriteDocumentation
        Documentation = text
    End Sub

    Public Function DocumentationParent() As IDocumentableTreeItemContainer Implements IDocumentableTreeItem.DocumentationParent
        ' Nothing marks the dashboard as the root of the documentation tree.
        Return Nothing
    End Function

    Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
        Return Reports
    End Function
#End Region

    Public Sub RenewGuid()
        Guid = Maths.CreateGuid(8)
    End Sub

    Public ReadOnly Property DefaultFileName As String Implements ISaveableAs.DefaultFileName
        Get
            ' The name of the report as published, without its order prefix; a new dashboard
            ' gets the NewDocument literal.
            Return Me.Nombre
        End Get
    End Property

    Public Sub OnBeforeSaveAs() Implements ISaveableAs.OnBeforeSaveAs
        ' Gives a copy saved under a new name its own Guid; ReportDefinition objects created
        ' afterwards copy the new value.
        Me.RenewGuid()
    End Sub
End Class
