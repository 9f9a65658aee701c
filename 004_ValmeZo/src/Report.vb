' Holds a report's sheets and one shared MultiPredicate of filters, and decides when panel queries
' run. Each filter predicate carries a SheetFilterMode and a list of sheet Guids. Adding a sheet
' to Sheets merges that sheet's predicates into the shared set, and removing a sheet strips its
' Guid from them. New filters, becoming visible and the set's RequestUpdateEvent all lead to
' ExecutePendingPanels, which runs pending panels only when the dashboard runs queries
' automatically and CanExecute holds. Nothing can execute until Initialize or the Dashboard
' constructor has set IsInitialized.
Imports System.Collections.ObjectModel
Imports Crono.Documents
Imports Crono.Language.Text
Imports Crono.Sql

<Image(Images16.DocumentChart)>
Public Class Report
  Inherits ReportBase
  Implements IReport

  Private _Dashboard As Dashboard
  ''' <summary>
  ''' The setter also makes the new dashboard the predicate set's ParameterDependent, so filter
  ''' parameters follow the current dashboard.
  ''' </summary>
  Public Overrides Property Dashboard As Dashboard
    Set(value As Dashboard)
      _Dashboard = value
      Predicados.ParameterDependent = value
    End Set
    Get
      Return _Dashboard
    End Get
  End Property

  Public Overrides Property Name As String

  Public ReadOnly Property Catalog As ICommonCatalog
    Get
      ' This is Nothing until a dashboard is assigned, and callers pass that Nothing catalog on.
      Return Dashboard?.Catalogo
    End Get
  End Property

  ''' <summary>
  ''' Declared WithEvents so that Predicados_SolicitudActualizarEvent handles RequestUpdateEvent;
  ''' reassigning the field moves the handler to the new instance.
  ''' </summary>
  Public WithEvents Predicados As MultiPredicate
  Public Property Predicates As Sql.ISydadexConsulta Implements IReport.Predicates
    Get
      ' Reading always yields Nothing; the filters are reachable only through Predicados and
      ' ReportPredicates.
      Return Nothing
    End Get
    Set(value As Sql.ISydadexConsulta)
      ' A Nothing value leaves the current Predicados untouched.
      If value IsNot Nothing Then
        Me.Predicados = New MultiPredicate(value) With {.ParameterDependent = Dashboard, .Catalog = Catalog}
      End If
    End Set
  End Property

  Private Property ReportPredicates As IEnumerable(Of IQueryPredicateBase) Implements IReport.ReportPredicates
    Get
      Return Me.Predicados.SubPredicates
    End Get
    Set(value As IEnumerable(Of IQueryPredicateBase))
      ' Replaces the whole set rather than merging, so any earlier filters are dropped.
      Me.Predicados = New MultiPredicate(value) With {.ParameterDependent = Dashboard, .Catalog = Catalog}
    End Set
  End Property

  Public Sub FijarPredicado(sql As String)
    ' Parses the SQL against the dashboard's catalog, which is Nothing without a dashboard,
    ' appends the result to the shared set, then asks for a run.
    Dim pred = MultiPredicate.CreateFromExpression(sql.ToExpression(Dashboard?.Catalogo))
    Me.Predicados.Predicados.AddRange(pred)
    ExecutePendingPanels()
  End Sub

  ''' <summary>
  ''' Assigning a new collection through Sheets rewires this handler to it, but sheets already in
  ''' that collection raise no Add, so their predicates are not merged.
  ''' </summary>
  Private WithEvents _Sheets As New ObservableCollection(Of Sheet)
  Private Sub OnSheetsCollectionChanged(sender As Object, e As Specialized.NotifyCollectionChangedEventArgs) Handles _Sheets.CollectionChanged
    ' Adds are merged only once a dashboard is set, while removals always run. Other actions such
    ' as Replace, Move and Reset are ignored.
    If e.Action = Specialized.NotifyCollectionChangedAction.Add AndAlso Me.Dashboard IsNot Nothing Then
      For Each sheet As Sheet In e.NewItems
        AddNewSheetPredicates(sheet)
      Next
    ElseIf e.Action = Specialized.NotifyCollectionChangedAction.Remove Then
      For Each sheet As Sheet In e.OldItems
        RemoveOldSheetPredicates(sheet)
      Next
    End If
  End Sub
  ''' <summary>
  ''' Reuses an equivalent predicate in the shared set or adds a clone scoped to this sheet. For
  ''' example, sheet B with a filter equal to one scoped to {A} widens it to {A, B}. A Global match
  ''' is left alone.
  ''' </summary>
  Private Sub AddNewSheetPredicates(sheet As Sheet)
    If sheet.PredicatesThatAffectsMe.IsNotNullOrEmpty Then
      For Each p As PredicateBase In sheet.PredicatesThatAffectsMe
        Dim found As PredicateBase = Me.Predicados.Predicados.FindEquivalentPredicate(p)
        If found Is Nothing Then
          ' The shared set gets its own copy, so the sheet's predicate is not modified.
          Dim newPredicate As PredicateBase = p.CronoClone
          newPredicate.SheetFilterMode = SheetFilterMode.NotGlobal
          newPredicate.SheetsFiltered = {sheet.Guid}
          Me.Predicados.Predicados.AddPredicate(newPredicate)
        ElseIf found.SheetFilterMode <> SheetFilterMode.Global Then
          If found.SheetsFiltered.EmptyIfNull.Contains(sheet.Guid) = False Then
            ' Builds a new list, so a Nothing SheetsFiltered becomes just {sheet.Guid}.
            found.SheetsFiltered = found.SheetsFiltered.EmptyIfNull.Concat({sheet.Guid}).ToList
          End If
        End If
      Next
    End If
  End Sub
  ''' <summary>
  ''' Reverses the add for NotGlobal predicates found in the shared set: {A, B} minus B leaves {A},
  ''' while {B} minus B is empty and the predicate is removed.
  ''' </summary>
  Private Sub RemoveOldSheetPredicates(sheet As Sheet)
    If sheet.PredicatesThatAffectsMe.IsNotNullOrEmpty Then
      For Each p As PredicateBase In sheet.PredicatesThatAffectsMe
        If Me.Predicados.Predicados.Contains(p) AndAlso
           p.SheetFilterMode = SheetFilterMode.NotGlobal AndAlso
           p.SheetsFiltered.EmptyIfNull.Contains(sheet.Guid) Then
          p.SheetsFiltered = p.SheetsFiltered.Except({sheet.Guid}).ToList
          If p.SheetsFiltered.IsNullOrEmpty Then
            Me.Predicados.Predicados.Remove(p)
          End If
        End If
      Next
    End If
  End Sub

  Public Property Sheets As ObservableCollection(Of Sheet) Implements IReport.Sheets
    Set(value As ObservableCollection(Of Sheet))
      _Sheets = value
    End Set
    Get
      Return _Sheets
    End Get
  End Property

  Public Property IsVisible As Boolean Implements IReport.IsVisible
    Set(value As Boolean)
      _IsVisible = value
      If value Then
        ' Becoming visible runs the panels left pending while the report was hidden; hiding runs
        ' nothing.
        ExecutePendingPanels()
      End If
    End Set
    Get
      Return _IsVisible
    End Get
  End Property
  Private _IsVisible As Boolean

  Public ReadOnly Property IsInitialized As Boolean
    Get
      Return _IsInitialized
    End Get
  End Property
  Private _IsInitialized As Boolean

  ''' <summary>
  ''' Replaced with a new Guid right before each forced execution of pending panels.
  ''' </summary>
  Friend RememberSydadexSqlSeed As Guid
  Friend Sub UpdateCatalogOnChildren()
    ' Pushes the current catalog to the predicate set first and then to each sheet.
    Predicados.Catalog = Catalog
    Sheets.ForEach(
      Sub(sheet As Sheet)
        sheet.UpdateCatalogOnChildren()
      End Sub)
  End Sub

  Friend Sub ChangeRememberSydadexSqlSeed()
    RememberSydadexSqlSeed = System.Guid.NewGuid
  End Sub

  Friend Sub ForgetColumnExpresionsInformation()
    ' Clears expression information on every column of each panel that has a query.
    For Each col In Panels.Where(Function(p) p.Consulta IsNot Nothing).SelectMany(Function(p) p.Consulta.Columns)
      col.ForgetExpressionInformation()
    Next
  End Sub

  Public Sub New()
    ' Dashboard is still Nothing here, so ParameterDependent starts as Nothing until Dashboard is
    ' assigned.
    Me.Predicados = New MultiPredicate With {.ParameterDependent = Dashboard}
  End Sub
  Public Sub New(dashboard As Dashboard)
    Me.New
    ' This runs before Dashboard is set, so the collection handler skips predicate merging for
    ' this first sheet.
    NewSheet()
    Me.Dashboard = dashboard
    If dashboard.CatalogGuid IsNot Nothing Then
      UpdateCatalogOnChildren()
    End If
    ' Set last so that CanExecute stays false during construction.
    _IsInitialized = True
  End Sub

  ''' <summary>
  ''' Counter behind the default sheet names. It only grows, so after three sheets the next one uses
  ''' 4 even if one was removed; Initialize resets it to the sheet count.
  ''' </summary>
  Private NumHojasCreadas As Integer = 0
  Private Function CreateSheet() As Sheet
    NumHojasCreadas += 1
    Return New Sheet(Me) With {.Nombre = String.Format(Language.Literals.SheetParameter, NumHojasCreadas)}
  End Function

  Public Function InsertNewSheet(index As Integer) As Sheet Implements IReport.InsertNewSheet
    Dim sheet = CreateSheet()
    ' An index outside 0..Count makes Insert throw ArgumentOutOfRangeException.
    Me.Sheets.Insert(index, sheet)
    Return sheet
  End Function

  Public Function NewSheet() As Sheet Implements IReport.NewSheet
    Dim sheet = CreateSheet()
    Me.Sheets.Add(sheet)
    Return sheet
  End Function

  ReadOnly Property VisibleSheet As Sheet
    Get
      ' Returns the first sheet flagged EsVisible, or Nothing if none is.
      Return Me.Sheets.FirstOrDefault(Function(sheet) sheet.EsVisible)
    End Get
  End Property

  Public Function SheetGuids() As IEnumerable(Of String)
    Return Me.Sheets.Select(Function(sheet) sheet.Guid).ToList
  End Function

  Private Sub Predicados_SolicitudActualizarEvent(sender As Object, e As EventArgs) Handles Predicados.RequestUpdateEvent
    ExecutePendingPanels()
  End Sub

  Public Overrides Function IsDocumented() As Boolean
    ' Without its own text, the report counts as documented if any sheet is.
    If Not Documentation.IsNotNullOrEmpty Then
      Return (From sheet In Me.Sheets Where sheet.IsDocumented).Any
    End If
    Return True
  End Function
  Public Function DocumentationItems() As IEnumerable(Of IDocumentableTreeItem) Implements IDocumentableTreeItemContainer.DocumentationItems
    Return Sheets
  End Function

  Public ReadOnly Property VariablesUsed As IEnumerable(Of String)
    Get
      ' De-duplicates case-insensitively, so "Year" and "year" from two panels appear once.
      Return Panels.SelectMany(Function(p) p.VariablesUsed).DistinctCaseInsensitive
    End Get
  End Property

  Public ReadOnly Property ParametersUsed As IEnumerable(Of Parameter)
    Get
      ' A variable with no dashboard parameter, or with no dashboard at all, gives Nothing and is
      ' dropped.
      Return VariablesUsed.Select(Function(var) Dashboard?.GetParameter(var)).SkipNulls
    End Get
  End Property

  Public Sub ExecutePendingPanels()
    ' With no dashboard the nullable result is Nothing, which If treats as false.
    If Dashboard?.ExecuteQueriesAutomatically Then
      ForceExecutePendingPanels()
    End If
  End Sub
  ''' <summary>
  ''' Ignores ExecuteQueriesAutomatically; explicit runs through IReport come here.
  ''' </summary>
  Friend Sub ForceExecutePendingPanels()
    If CanExecute() Then
      ChangeRememberSydadexSqlSeed()
      Panels.ExecutePending()
    End If
  End Sub
  Private Sub IReport_ExecutePendingPanels() Implements IReport.ExecutePendingPanels
    ForceExecutePendingPanels()
  End Sub
  Private Function CanExecute() As Boolean
    ' Requires a set and initialized dashboard and an initialized, visible report.
    Return Me.Dashboard IsNot Nothing AndAlso
           Me.Dashboard.IsInitialized AndAlso
           IsInitialized AndAlso
           IsVisible
  End Function
  Friend Overrides Sub Initialize(dashboard As Dashboard)
    Me.Dashboard = dashboard
    ' Moves each sheet's own predicates into the report-level set.
    Me.Sheets.ForEach(AddressOf MigrarFiltrosHoja)
    Me.Predicados.Catalog = dashboard.Catalogo
    Me.Predicates = Me.Predicates
    ' Resyncs the name counter so that new sheets number after the loaded ones.
    Me.NumHojasCreadas = Me.Sheets.Count
    Me.InitializeSheets(dashboard.Catalogo)
    _IsInitialized = True
  End Sub
  Private Sub MigrarFiltrosHoja(sheet As Sheet)
    ' ToList takes a snapshot, so the loop does not enumerate the live collection while predicates
    ' are deleted and moved.
    For Each p In sheet.Predicados.Predicados.ToList
      p.Delete()
      ' Scopes the moved predicate to this one sheet; its SheetFilterMode is left as it was.
      p.SheetsFiltered = {sheet.Guid}
      Me.Predicados.Predicados.AddPredicate(p)
    Next
  End Sub

  'Itera filtros (primero globales y luego los no globales)
  Public Iterator Function PropagatedFilters() As IEnumerable(Of PredicateBase)
    ' The shared set is yielded as one predicate, and only when it holds filters.
    If Me.Predicados.Predicados.Count > 0 Then
      Yield Me.Predicados
    End If

    Dim VisibleSheet As Sheet = Me.VisibleSheet
    If VisibleSheet IsNot Nothing Then
      ' With no visible sheet, only the shared set is yielded.
      For Each p In VisibleSheet.Paneles
        For Each yielda In p.SelectionToPredicates
          Yield yielda
        Next
      Next
    End If
  End Function

  ''' <summary>
  ''' Yields at most one string: the enabled shared predicates that affect the query's sheet and
  ''' suit the query, joined with And. It yields nothing when none apply.
  ''' </summary>
  Friend Iterator Function FiltersFor(query As Query) As IEnumerable(Of String)
    Dim sheet As Sheet = query.Panel.Sheet
    Dim filters = From crit In Me.Predicados.EnabledPredicates()
                  Where sheet.IsAffectedBy(crit) AndAlso
                        query.EsCompatibleCon(crit)

    If Not filters.IsNullOrEmpty Then
      Yield Sql.TiposUnionFiltros.[And].ConcatFilters(filters)
    End If
  End Function
End Class
