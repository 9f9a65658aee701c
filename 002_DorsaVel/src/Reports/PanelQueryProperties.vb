' Lets the user edit a query and shows the query's SQL text, the SQL the catalog produces from it,
' and, in table view, the query's result rows. ActualizarSQL is the hub: it runs on the query's
' RequestUpdateEvent and after each accepted sub-panel (top, order, final filter, bundle,
' catalog). It writes both SQL boxes, sets IsValidSQL and, in table view, calls CargarDatos.
' CargarDatos reads IsValidSQL, the cronoSQL text and UltimaQueryEjecutada to decide whether to
' run the query again. Items received from the catalog explorer become columns or predicates of
' the current Query, and saving succeeds only if the query compiles against the catalog.
Imports System.ComponentModel
Imports System.Collections.ObjectModel
Imports System.Windows
Imports System.Windows.Media
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Reports
Imports DorsaVel.Paneles

Namespace Reports
Public Class PanelQueryProperties : Inherits PanelBase : Implements IExpressionReceiver, IDataGridViewContenedor

    Property DataTable As New DataTable
    Property CronoProducto As CronoProducts
    ''' <summary>
    ''' Replaced only through AsignarNuevaConsulta, which writes the backing field _Query.
    ''' </summary>
    ReadOnly Property Query As Query
    Public ReadOnly Property ColumnsViewModels As ObservableCollection(Of QueryColumnViewModel)
        Get
            ' Built from the current Query on each read, so it follows a query swap.
            Return ViewModels(Query.Columns)
        End Get
    End Property
    Public ReadOnly Property ConsultaOrdenada As Boolean
        Get
            Return Query.EstaOrdenada
        End Get
    End Property
    Public ReadOnly Property ConsultaIsTop As Boolean
        Get
            Return Query.IsUsingTopFilter
        End Get
    End Property
    Public ReadOnly Property QueryHasFinalFilter As Boolean
        Get
            Return Query.FinalFilter IsNot Nothing
        End Get
    End Property
    Public ReadOnly Property QueryIsBundled As Boolean
        Get
            Return Query.IsBundled
        End Get
    End Property
    Public Property QueryIsSelectAll As Boolean
        Get
            Return Query.IsSelectAll
        End Get
        Set(value As Boolean)
            Query.IsSelectAll = value
        End Set
    End Property
    Public CatalogLocation As IReadableFileLocation
    Public Property Catalogo As ICommonCatalog
    ''' <summary>
    ''' Keeps the last known catalog guid, so it survives when the catalog itself is Nothing.
    ''' </summary>
    Private CatalogGuid As String
    Private _EditorView As VistaEditor
    Public Property EditorView As VistaEditor
        Get
            Return _EditorView
        End Get
        Set(value As VistaEditor)
            _EditorView = value
            ' Entering table view loads results, but CargarDatos skips the run if the SQL text has
            ' not changed since the last run.
            If value = VistaEditor.Table AndAlso _EditorView = VistaEditor.Table Then
                CargarDatos()
            End If
        End Set
    End Property
    ''' <summary>
    ''' View requested by the options, applied in the Loaded handler rather than in the constructor.
    ''' </summary>
    Private ReadOnly _StartView As VistaEditor

    Private IsValidSQL As Boolean
    ''' <summary>
    ''' Text of the last query run into the grid; CargarDatos compares it with cronoSQL to avoid
    ''' repeat runs.
    ''' </summary>
    Private UltimaQueryEjecutada As String = String.Empty
    Sub New(options As PanelQueryPropertiesOptions)
        MyBase.New(ValmeZo.Language.Literals.QueryEditor, "query-editor")
        InitializeComponent()
        CronoProducto = EntryAssembly.Product

        DataTable.AssignDataSet
        Catalogo = options.Catalog
        CatalogLocation = options.CatalogLocation
        CatalogGuid = {options.Catalog?.Guid, options.CatalogGuid}.FirstNotNull


        Me._StartView = options.View
        If CronoProducto = CronoProducts.CronoDashboard Then
            MostrarBtnAceptar = False
            MostrarBtnCancelar = False
        End If

        StartSize = New Size(800, 600)
        AcceptIconVisible = False
        ' Runs before DataContext is set, which is why AsignarNuevaConsulta reaches the context
        ' through a null-conditional call.
        AsignarNuevaConsulta(options.Query.CronoClone)
        DataContext = New Clon(Me)

    End Sub
    Private Sub PanelBase_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ' Assigning through the property means a table start view loads data once the panel is
        ' shown.
        If _StartView <> EditorView Then
            EditorView = Me._StartView
            NotifySomePropertiesMightHaveChanged
        End If
    End Sub
    Private Sub AsignarNuevaConsulta(c As Common.Query)
        c.Catalog = Catalogo
        ' Detaches the previous query's update handler and column links first, so its later
        ' changes no longer refresh this panel.
        If Me.Query IsNot Nothing Then
            RemoveHandler Me.Query.RequestUpdateEvent, AddressOf ActualizarSQL
            Query.Columns.DesVincular
        End If
        _Query = c
        ' SQL is regenerated before subscribing, so the boxes reflect the new query at once.
        ActualizarSQL(Nothing, Nothing)
        AddHandler c.RequestUpdateEvent, AddressOf ActualizarSQL
        CType(Me.DataContext, Clon)?.NotifySomePropertiesMightHaveChanged
    End Sub
    Private Sub ActualizarSQL(sender As Object, e As System.EventArgs)
        Try
            Dim cronSql = Query.SydadexSqlSinGuids(Nothing)
            cronoSQL.Text = cronSql
            Dim transpiledSql As String = String.Empty
            ' With empty text or no catalog the SQL box is cleared, yet IsValidSQL still ends up
            ' True.
            If Not cronSql.IsNullOrEmpty AndAlso Catalogo IsNot Nothing Then
                transpiledSql = Catalogo.TranspileSelect(cronSql)
                ' For catalogs with server endpoints, five carriage returns and a formatted line
                ' with the data URL are appended below the query text.
                If Catalogo.HasServerEndpoints Then
                    Dim sliceUri = Catalogo.GetDataUrl(cronSql, SchemaMode.Both).ToString
                    cronoSQL.Text = cronSql & New String(Chr(13), 5) & String.Format(ValmeZo.Language.Literals.HyphenHyphenServiceUrlColonParameter, sliceUri)
                End If

            End If
            Me.SQL.Text = transpiledSql
            IsValidSQL = True
            If EditorView = VistaEditor.Table Then
                CargarDatos()
            End If
        Catch ex As Exception
            ' The error message replaces the SQL, and IsValidSQL False makes CargarDatos clear the
            ' grid without running anything.
            Me.SQL.Text = ex.Message
            IsValidSQL = False
            Exit Sub
        End Try
    End Sub
    ''' <summary>
    ''' Used as a validity check by saving and by catalog change; any failure, including a missing
    ''' catalog, shows an error box and returns False.
    ''' </summary>
    Private Function VerificarCronoSql() As Boolean
        Try
            Catalogo.TranspileSingle(Query.SydadexSqlSinGuids(Nothing))
            Return True
        Catch ex As Exception
            Box(ValmeZo.Language.Literals.ThereIsAnErrorWithTheQuery, ex)
            Return False
        End Try
    End Function

    Property CerrarCommand As Comando = New Comando(AddressOf Close)
    Property EditFinalFilterCommand As Comando = New Comando(AddressOf EditarFinalFilter)
    Property EditBundledCommand As Comando = New Comando(AddressOf EditarBundle)
    Property CambiarCatalogoCommand As Comando = New Comando(AddressOf CambiarCatalogo, AddressOf MostrarCambiarCatalogoCommand)
    ''' <summary>
    ''' The sub-panels return True when accepted; only then is the SQL regenerated.
    ''' </summary>
    Private Sub EditarFinalFilter()
        If PanelFinalFilter.Show(Query) Then
            ActualizarSQL(Nothing, Nothing)
        End If
    End Sub
    Private Sub EditarBundle()
        If PanelBundledManagement.Show(Query) Then
            ActualizarSQL(Nothing, Nothing)
        End If
    End Sub
    ''' <summary>
    ''' Catalog change is offered only in the CronoQuery product.
    ''' </summary>
    Private Function MostrarCambiarCatalogoCommand() As Boolean
        Return CronoProducto = CronoProducts.CronoQuery
    End Function
    Private Sub CambiarCatalogo()
        ' The query counts as empty when it has no columns, no predicates, no top filter with
        ' assigned properties and no final filter; the picker then opens with nothing preselected.
        Dim newCatalog As Boolean = Query.Columns.IsEmpty AndAlso Query.Predicates.Predicados.IsEmpty AndAlso (Query.TopFilter Is Nothing OrElse Not Query.TopFilter.IsAnyPropertyAssigned) AndAlso Query.FinalFilter Is Nothing
        Dim selectedGuid As String = If(newCatalog, Nothing, CatalogGuid)
        Dim p As New PanelSeleccionCatalogo(CatalogLocation, selectedGuid)
        If VentanaBase.MostrarVentana(p) Then
            Catalogo = p.Catalog
            CatalogLocation = p.SelectedCatalogLocation
            CatalogGuid = {Catalogo?.Guid, CatalogGuid}.FirstNotNull
            Query.Catalog = Catalogo
            CType(Me.DataContext, Clon).NotifySomePropertiesMightHaveChanged
            ActualizarSQL(Nothing, Nothing)
            ' For a non-empty query that no longer compiles against the chosen catalog,
            ' Query.Clone is reassigned through AsignarNuevaConsulta, which rebinds handlers and
            ' regenerates SQL.
            If Not newCatalog AndAlso Not VerificarCronoSql() Then
                AsignarNuevaConsulta(Query.Clone)
            End If
        End If
    End Sub

#Region "RecibirExplorador"
    ''' <summary>
    ''' Folders are ignored; filter items become predicates and everything else becomes a column.
    ''' </summary>
    Public Sub RecibirObjeto(o As ICommonBusinessItem) Implements IBusinessItemReceiver.RecibirObjeto
        If Not o.EsCarpeta Then
            If o.EsFiltro Then
                Query.Predicates.Predicados.AddPredicate(o)
            Else
                Query.Columns.AddColumna(o)

            End If
        End If
    End Sub


    Public Sub RecibirExpresion(exp As IExpression) Implements IExpressionReceiver.RecibirExpresion
        Query.Columns.AddColumna(exp)
    End Sub

    Public Sub ReceiveFunction(bi As ICommonBusinessItem, op As CustomSqlFunctions) Implements IExpressionReceiver.ReceiveFunction
        Query.Columns.AddColumna(bi, op)
    End Sub

    Private Sub ExploradorCatalogo_ObjetoFiltradoDoubleClick(sender As Object, objetoFiltrado As ObjetoFiltrado)
        Query.Predicates.Predicados.AddPredicate(objetoFiltrado)
    End Sub

#End Region
    Property TopCommand As New Comando(AddressOf ConfigurarTop)
    Private Sub ConfigurarTop()
        ' The result carries IsAccepted and the chosen Value; a cancelled dialog leaves the top
        ' filter unchanged.
        Dim r = PanelSelectTop.Show(Query.TopFilter, Query)
        If r.IsAccepted Then
            Query.TopFilter = r.Value
            ActualizarSQL(Nothing, Nothing)
        End If
    End Sub

    Property OrderCommand As Comando = New Comando(AddressOf ConfigurarOrderBy)
    Private Sub ConfigurarOrderBy()
        Dim p As New PanelOrderBy(Query)
        If VentanaBase.MostrarVentana(p) Then
            ActualizarSQL(Nothing, Nothing)
        End If
    End Sub

    ReadOnly Property ClearColumnsCommand As New Comando(AddressOf ClearColumns)
    ReadOnly Property NewCalculatedColumnCommand As New Comando(AddressOf NewCalculatedcolumn)
    ReadOnly Property ClearPredicatesCommand As New Comando(AddressOf ClearPredicates)
    Private Sub ClearColumns()
        Query.ClearColumns
    End Sub
    Private Sub NewCalculatedcolumn()
        MetodosColumnas.NuevaColumnaCalculada(Query.Columns)
    End Sub
    Private Sub ClearPredicates()
        Query.ClearPredicates
    End Sub

    Public ReadOnly Property AdornerArea As Visual Implements IDataGridViewContenedor.AdornerArea
        Get
            Return Me
        End Get
    End Property

    Public Sub Grid_PreviewDragOverUnHandled(sender As Object, e As DragEventArgs) Implements IDataGridViewContenedor.Grid_PreviewDragOverUnHandled

    End Sub

    ''' <summary>
    ''' Closing with save is allowed only if the query compiles against the current catalog.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        Return VerificarCronoSql()
    End Function

    ''' <summary>
    ''' Async Sub, so every failure is caught inside and shown in a box. Repeated calls with
    ''' unchanged text, such as switching to table view twice without edits, run the query only
    ''' once.
    ''' </summary>
    Private Async Sub CargarDatos()
        If Not UltimaQueryEjecutada.Equals(cronoSQL.Text) Then
            cargando.DeferedVisibility = True
            Dim resultado As DataTable = Nothing
            Try
                ' Rows and columns are cleared first, so with no columns or invalid SQL the grid stays empty.
                DataTable.Reset()
                ' Needs at least one column and SQL that generated without error.
                If Query.Columns.Count > 0 AndAlso IsValidSQL Then
                    Dim textoConsulta As String = cronoSQL.Text
                    ' The text is copied to a local first, so the background task never reads the
                    ' UI control; the merge happens back on the UI thread after the await.
                    Await Task.Run(Sub() resultado = Catalogo.ExecuteQuery(textoConsulta))
                    DataTable.Merge(resultado)
                End If
                ' Recorded even when nothing ran, but skipped when an exception occurs, so a
                ' failed query is retried on the next call.
                UltimaQueryEjecutada = cronoSQL.Text
            Catch ex As Exception
                Box(ex)
            End Try
            ' The loading indicator is hidden after both success and failure.
            cargando.DeferedVisibility = False
        End If
    End Sub
End Class
End Namespace
