' Lists SQL execution requests in a window and keeps their rows current while requests run. Show
' receives the requests, and the private constructor drops archived ones and wraps the rest in
' ExecutionRequestViewModel rows, which read every value from the request they wrap. A handler on
' the shared IsBusyChanged event refreshes every row, and OnClose removes it. Double-clicking a
' row opens that request in PanelSqlExecutionRequest. DeleteHistory archives all listed requests
' and empties the list, so a later Show leaves them out.
Imports System.Windows
Imports ValmeZo.Model

Namespace Paneles
Public Class PanelExecutionHistory
  Inherits PanelBase

#Region "Propiedades"
  Public Property History As ObjectModel.ObservableCollection(Of ExecutionRequestViewModel)

  Public Class ExecutionRequestViewModel
    Inherits NotifyPropertyChanged
    Friend ReadOnly CronoSqlExecutionRequest As ValmeZo.CronoSqlExecutionRequest
    Public ReadOnly Property Status As Common.ExecutionStatus
      Get
        Return CronoSqlExecutionRequest.Status
      End Get
    End Property
    Public ReadOnly Property Name As String
      Get
        Return CronoSqlExecutionRequest.Name
      End Get
    End Property
    Public ReadOnly Property Code As String
      Get
        Return CronoSqlExecutionRequest.CronoSql
      End Get
    End Property
    Public ReadOnly Property Duration As String
      Get
        Return CronoSqlExecutionRequest.Duration.ToDurationString(3)
      End Get
    End Property
    Public ReadOnly Property StartDate As Date?
      Get
        Return CronoSqlExecutionRequest.StartDate
      End Get
    End Property
    Public ReadOnly Property EndDate As Date?
      Get
        Return CronoSqlExecutionRequest.EndDate
      End Get
    End Property
    Public ReadOnly Property RecordsAffected As Integer?
      Get
        Return CronoSqlExecutionRequest.RecordsAffected
      End Get
    End Property

    Friend Sub New(req As ValmeZo.CronoSqlExecutionRequest)
      CronoSqlExecutionRequest = req
    End Sub
    ''' <summary>
    ''' Passing Nothing as the name follows the WPF convention that every property changed, so
    ''' Status, Duration, EndDate and RecordsAffected refresh in one call.
    ''' </summary>
    Friend Sub RaiseStatusMightHaveChanged()
      Me.RaisePropertyChanged(Nothing)
    End Sub
  End Class

  Public Property DeleteHistoryCommand As Comando = New Comando(Sub() DeleteHistory)
  Public Property DoubleClickCommand As Comando
  Private Sub OnItemDoubleClick(item As ExecutionRequestViewModel)
    PanelSqlExecutionRequest.Show(item.CronoSqlExecutionRequest)
  End Sub


#End Region

#Region "Constructors"
  Private Sub New(list As IEnumerable(Of ValmeZo.CronoSqlExecutionRequest))
    MyBase.New(Common.Language.Literals.SqlHistory)
    ' The second lambda accepts only ExecutionRequestViewModel arguments, so OnItemDoubleClick
    ' always receives a row and can read its request directly.
    DoubleClickCommand = New Comando(AddressOf OnItemDoubleClick, Function(item) TypeOf item Is ExecutionRequestViewModel)
    InitializeComponent()

    ' A null list gives an empty history. Given three requests with one archived, only two rows
    ' appear.
    History = New ObjectModel.ObservableCollection(Of ExecutionRequestViewModel)(list.EmptyIfNull.Where(Function(req) Not req.IsArchived).Select(Function(req) New ExecutionRequestViewModel(req)))
    DataContext = New Clon(Me)

    StartSize = New Size(800, 500)
    AcceptIconVisible = False
    MostrarBtnCancelar = False
    ' The event is Shared, so the delegate keeps this panel reachable until OnClose removes it.
    AddHandler ValmeZo.CronoSqlExecutionRequest.IsBusyChanged, AddressOf OnExecutionRequestIsBusyChanged
  End Sub
  Private Sub DeleteHistory()
    For Each req In History
      ' Archiving before clearing keeps these requests out of future windows, because the
      ' constructor skips archived requests.
      req.CronoSqlExecutionRequest?.Archive
    Next
    History.Clear
  End Sub
  Private Sub OnExecutionRequestIsBusyChanged(isBusy As Boolean)
    ' The isBusy value and the request that raised the event are ignored, so every row is
    ' refreshed on any change.
    History.EmptyIfNull.ForEach(Sub(req) req.RaiseStatusMightHaveChanged)
  End Sub
  Public Overrides Sub OnClose()
    MyBase.OnClose
    RemoveHandler ValmeZo.CronoSqlExecutionRequest.IsBusyChanged, AddressOf OnExecutionRequestIsBusyChanged
  End Sub
  Public Shared Sub Show(list As IEnumerable(Of ValmeZo.CronoSqlExecutionRequest))
    VentanaBase.MostrarVentana(new PanelExecutionHistory(list))
  End Sub

#End Region

#Region "Comandos"
  Public Shared Property ShowGlobalExecutionHistoryCommand As Comando = New Comando(AddressOf ShowGlobalExecutionHistory)
#End Region

#Region "Métodos Comando"
  Private Shared Sub ShowGlobalExecutionHistory()
    ' This opens the same panel over every known request rather than a caller-supplied list.
    Show(Common.CronoSqlExecutionRequest.AllRequests)
  End Sub
#End Region

End Class
End Namespace
