' Edits a cube in a dialog, covering its catalog, connection, items and filter predicates.
' Commands change the catalog, rebuild the SQL preview and create the cube database. Predicates
' are edited on a copy that reaches the cube only when saving succeeds. EditCube opens the dialog
' and, if it is accepted, runs database creation at once, while NewCube first makes sure a default
' cube connection exists.
Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DorsaVel.Controls
Imports DorsaVel.Paneles

Namespace Reports
    Public Class PanelCubeProperties
        Inherits PanelBase
        Implements IBusinessItemReceiver

#Region "Properties"

#Region "Presentation"
        Private _SelectedView As CubePropertiesView = CubePropertiesView.Properties
        Public Property SelectedView As CubePropertiesView
            Get
                Return _SelectedView
            End Get
            Set(value As CubePropertiesView)
                ' UpdateSql runs when the view being left has the underlying value zero, before
                ' the new value is stored.
                If _SelectedView = 0 Then
                    UpdateSql()
                End If
                _SelectedView = value
            End Set
        End Property
#End Region

#Region "Common properties"
        <ModelProperty>
        Public Property SourceCatalogLocation As FileLocation
        Public ReadOnly Property CatalogPath As String
            Get
                Return SourceCatalogLocation?.Localizator
            End Get
        End Property
#End Region

#Region "SQL"

        Public ReadOnly Property AtomicQueries As IEnumerable(Of IAtomicQuery)
        Public Property SelectedAtomicQuery As IAtomicQuery
        <ModelProperty>
        Public Property Connection As IDataSource
        <ModelProperty>
        Public Property SourceCatalog As ICommonCatalog
        <ModelProperty>
        Public Property CubeItems As List(Of ICubeItem)
        Public Property Predicates As MultiPredicate

#End Region

#End Region

#Region "Constructors"
        Private Sub New(cube As Cube)
            MyBase.New(Literals.CubeProperties)
            InitializeComponent()
            _cube = cube
            ' A new MultiPredicate built from the cube's predicates is the one edited here.
            Predicates = New MultiPredicate(_cube.Predicates) With {.Catalog = _cube.SourceCatalog}
            ConnectionField.AvailableDataSourceTypes = {GetType(DatasourceSqlServer)}
            EstablecerViewModel(cube, False)
            Me.StartSize = New Size(800, 600)
            AcceptIconVisible = False
            AcceptButtonText = Literals.Execute
            AcceptButtonIcon = Recursos.BitmapImage("/Resources/img/32x32/media_play.png")
            AcceptIconVisible = True
        End Sub

#End Region

#Region "Commands"

        Private Sub UpdateSql()
            ' The selected query's name is kept so the same query can be reselected after the
            ' rebuild. Clearing the selection first leaves nothing selected if parsing fails.
            Dim atQuer As String = SelectedAtomicQuery?.Name
            Try
                SelectedAtomicQuery = Nothing
                ' A temporary cube with the current catalog, items and predicates yields the SQL
                ' sentence, which the catalog parses into atomic queries.
                Dim sql = (New Cube With
                    {
                        .SourceCatalog = SourceCatalog,
                        .CubeItems = CubeItems,
                        .Predicates = Predicates
                    }).SydadexSqlSentence

                _AtomicQueries = SourceCatalog.ParseSingleSelect(sql).AtomicQueries
                ViewModelClon.NotifyPropertyChanged(NameOf(AtomicQueries))
                If Not atQuer.IsNullOrEmpty() Then
                    ' For example, if the query named Ventas was selected and the new list has a
                    ' name that EsIgualA matches, it stays selected. Otherwise the first query is
                    ' chosen, or Nothing for an empty list.
                    SelectedAtomicQuery = AtomicQueries.FirstOrDefault(Function(aq) aq.Name.EsIgualA(atQuer))
                End If
                If SelectedAtomicQuery Is Nothing Then SelectedAtomicQuery = AtomicQueries.FirstOrDefault()
                ViewModelClon.NotifyPropertyChanged(NameOf(SelectedAtomicQuery))
            Catch ex As Exception
                ' Any failure while building or parsing clears the list, notifies the view and
                ' shows the error.
                _AtomicQueries = Nothing
                ViewModelClon.NotifyPropertyChanged(NameOf(AtomicQueries))
                ViewModelClon.NotifyPropertyChanged(NameOf(SelectedAtomicQuery))
                UserInteraction.Box(ex)
            End Try
        End Sub

        Public Property CreateDatabaseCommand As New Comando(Sub() CreateDatabase())
        Private Sub CreateDatabase()
            ' The cube sent to creation shares the edited cube's Guid and uses the panel's current
            ' values, but not its predicates.
            Dim c = New Cube With
                {
                    .Guid = _cube.Guid,
                    .Connection = Connection,
                    .CubeItems = CubeItems,
                    .SourceCatalog = SourceCatalog
                }
            Dim ctx = New EngineContext With
                {
                    .Connection = Connection
                }
            PanelEjecucion.Show(New CreateCubeDataBaseAction(c), ctx)
        End Sub

        Public Property SaveAndCloseCommand As New Comando(Sub() SaveAndClose())
        Private Sub SaveAndClose()
            Aceptar()
        End Sub

        Private ReadOnly _cube As Cube
        Public ReadOnly Property ChangeCatalogCommand As New Comando(Sub() ChangeCatalog())
        Private Sub ChangeCatalog()
            Dim paneSeCat = New PanelSeleccionCatalogo(False)
            If VentanaBase.MostrarVentana(paneSeCat) Then
                SourceCatalogLocation = paneSeCat.SelectedCatalogLocation
                ' Choosing a catalog with the same Guid keeps the current items and predicates.
                If Not SourceCatalog?.Guid.EsIgualA(paneSeCat.Catalog?.Guid) Then
                    'Se deben eliminar todas las tablas del cubo para evitar que pertenezcan a catálogos diferentes
                    CubeItems = New List(Of ICubeItem)
                    Predicates = New MultiPredicate With {.Catalog = paneSeCat.Catalog}
                End If
                SourceCatalog = paneSeCat.Catalog
            End If
        End Sub
#End Region
        ''' <summary>
        ''' A failed base save leaves the cube's predicates untouched.
        ''' </summary>
        Public Overrides Function GuardarCambios() As Boolean
            If MyBase.GuardarCambios() Then
                _cube.Predicates = Predicates
                Return True
            Else
                Return False
            End If
        End Function
        Public Sub RecibirObjeto(o As ICommonBusinessItem) Implements IBusinessItemReceiver.RecibirObjeto
            ' The received object becomes a new CubeItem under the tree's parent node, which must
            ' be a NodesCubeItems. Without a tree or parent node, the object is ignored.
            If treeCubeItems?.NodoPadre IsNot Nothing Then
                DirectCast(treeCubeItems.NodoPadre, NodesCubeItems).AddNewChild(New CubeItem(o))
            End If
        End Sub

#Region "Shared methods"

        ''' <summary>
        ''' Launches the creation of a new cube
        ''' </summary>
        ''' <param name="cube"></param>
        ''' <returns></returns>
        Public Shared Function NewCube(cube As Cube) As Boolean
            ' Cancelling the connection dialog abandons the new cube. The default is read again
            ' afterwards, so a connection chosen in that dialog is the one assigned.
            If Config.Common.DefaultCubeConnection Is Nothing AndAlso Not PanelSelectDefaultConnection.Show() Then
                Return False
            End If
            cube.Connection = Config.Common.DefaultCubeConnection
            Return EditCube(cube)
        End Function

        Public Shared Function EditCube(cube As Cube) As Boolean
            Dim paneldir = New PanelCubeProperties(cube)
            ' True is returned once the creation panel has been shown, whatever the outcome of the
            ' creation.
            If VentanaBase.MostrarVentana(paneldir) Then
                Dim ctx = New EngineContext With
                {
                    .Connection = cube.Connection
                }
                Dim peje As New PanelEjecucion(New CreateCubeDataBaseAction(cube), ctx) With
                    {
                        .StartOnLoad = True,
                        .CloseOnFinish = True
                    }

                VentanaBase.MostrarVentana(peje)
                Return True
            End If
            Return False
        End Function
#End Region
    End Class
End Namespace
