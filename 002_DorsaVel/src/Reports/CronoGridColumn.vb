' A DevExpress grid column that records whether it is selected and when, so the owning grid's
' selected columns can be returned in the order the user picked them, each as the query column
' held by its DataContext view model. It also exposes commands for cell templates: shared ones
' that open a path or call it as an HTTP GET or POST and show the response, and a per-column one
' that shows cell text using the view model's double-click action. The static constructor
' overrides column metadata once for the type. A converter maps OrderMode to DevExpress sort order
' and back, with anything unmatched becoming None.
Imports System.Threading.Tasks
Imports System.Windows.Data
Imports DevExpress.Xpf.Grid
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Namespace Reports
Public Class CronoGridColumn : Inherits GridColumn : Implements IGridColumnView

#Region "Propiedades"

  'Es assignada por grilla padre cando se selecciona la columna y sirve para ordernar la selección. Se podría obtener al traer la colección de columnas de la grilla
  Public Property SelectionTimeSpan As Date

  Public Property IsSelected As Boolean Implements IGridColumnView.IsSelected
    Get
      Return _IsSelected
    End Get

    Set(value As Boolean)
      ' The time is stamped only on a False-to-True change, so setting True again keeps the
      ' column's place in the order. Deselecting keeps the old stamp until the column is selected
      ' again.
      If value And Not _IsSelected Then SelectionTimeSpan = Date.Now

      _IsSelected = value
    End Set
  End Property
  Private _IsSelected As Boolean
  ''' <summary>
  ''' Flag handed to the shared load helper together with this column.
  ''' </summary>
  Private EstaCargado As Boolean
#End Region
#Region "Comandos"
  Private Sub CronoGridColumn_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) Handles Me.Loaded
    ExtensionesDeGridColumn.OnColumnLoaded(Me, EstaCargado)
  End Sub

#End Region

#Region "IGridColumnView"
  Public Function ColumnaViewModel() As QueryColumnViewModel
    ' The DataContext must be a QueryColumnViewModel, or CType throws.
    Return CType(DataContext, QueryColumnViewModel)
  End Function
  Private Function ColumnasSeleccionadas() As IEnumerable(Of QueryColumn) Implements IColumnView.ColumnasSeleccionadas
    ' Every visible column of the owner grid must be a CronoGridColumn for the cast. If A is
    ' selected at 10:00 and B at 10:01, the result is A's column, then B's.
    Return Owner.VisibleColumns.Select(Function(c) CType(c, CronoGridColumn)).Where(Function(c) c.IsSelected).OrderBy(Function(c) c.SelectionTimeSpan).Select(Function(c) c.ColumnaViewModel.Column)
  End Function
#End Region

  Shared Sub New()
    'Sobreescribe metadata
    GridViewHelperForQueries.OverrideColumnMetadata(Of CronoGridColumn)()
  End Sub

  ''' <summary>
  ''' Shared commands are one instance for all columns, and CStr turns the bound parameter into the
  ''' path.
  ''' </summary>
  Shared ReadOnly Property CallHyperlinkPOSTCommand As New Comando(Async Sub(path As Object) Await CallHyperlinkAPI(CStr(path), True))

  Shared ReadOnly Property CallHyperlinkGETCommand As New Comando(Async Sub(path As Object) Await CallHyperlinkAPI(CStr(path), False))

  ''' <summary>
  ''' A per-instance command, because it needs this column's own view model.
  ''' </summary>
  Public ReadOnly Property ShowTextCommand As Comando = New Comando(AddressOf ShowText)
  Private Sub ShowText(ByVal text As String)
    GridViewHelperForQueries.ShowCellText(text, ColumnaViewModel.CellDoubleClickAction)
  End Sub

  Shared ReadOnly Property OpenHyperlinkCommand As New Comando(Sub(path As Object) OpenHyperlink(CStr(path)))
  Private Shared Sub OpenHyperlink(ByVal path As String)
    path.ProcessStart()
  End Sub

  ''' <summary>
  ''' Any exception while building the Uri, sending the request or showing the response ends in the
  ''' catch, which reports the path in a formatted localized message. POST sends Nothing as the
  ''' body.
  ''' </summary>
  Private Shared Async Function CallHyperlinkAPI(ByVal path As String, ByVal isPost As Boolean) As Task
    Try
      Dim result As System.Net.Http.HttpResponseMessage = Nothing
      Dim targetUri As Uri = path.ToUri
      If isPost Then
        result = Await targetUri.PostAsync(Nothing)
      Else
        result = Await targetUri.GetAsync
      End If
      result.ShowResult
    Catch ex As Exception
      Box(String.Format(Literals.CouldNotAccessToRouteParameterBetweenQuotes, path))
    End Try
  End Function

End Class

'************************************************************************************
Public Class OrderModeToColumnSortModeConverter : Implements IValueConverter
  ''' <summary>
  ''' OrderMode.None and any other value map to ColumnSortOrder.None.
  ''' </summary>
  Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.Convert
    Select Case CType(value, OrderMode)
      Case OrderMode.Asc
        Return DevExpress.Data.ColumnSortOrder.Ascending
      Case OrderMode.Desc
        Return DevExpress.Data.ColumnSortOrder.Descending
      Case Else
        Return DevExpress.Data.ColumnSortOrder.None
    End Select
  End Function

  ''' <summary>
  ''' This is the inverse of Convert; anything that is not Ascending or Descending becomes
  ''' OrderMode.None.
  ''' </summary>
  Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
    Select Case CType(value, DevExpress.Data.ColumnSortOrder)
      Case DevExpress.Data.ColumnSortOrder.Ascending
        Return OrderMode.Asc
      Case DevExpress.Data.ColumnSortOrder.Descending
        Return OrderMode.Desc
      Case Else
        Return OrderMode.None
    End Select
  End Function
End Class
End Namespace
