' Shows each DataTable in its own grid panel, stacked vertically in one docking layout.
' PopulateWithDataTables stores the tables in the shared Tables field and, on the UI thread,
' removes surplus panels, rebinds loaded ones and appends new ones. Panels are matched to tables
' by index, so panel n in LayoutRoot shows table n. Each grid's Loaded handler attaches the
' caller's delegates and binds its table itself, so a panel created before it loads still gets its
' data; the Unloaded handler detaches those delegates again.
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Docking.Base

Namespace Controls

  Public Class DockLayoutDataTables
    Inherits DockLayoutManager

    ''' <summary>
    ''' Closed panels are never listed in a bar for this control type.
    ''' </summary>
    Shared Sub New()
      ClosedPanelsBarVisibilityProperty.OverrideMetadata(GetType(DockLayoutDataTables), New FrameworkPropertyMetadata(ClosedPanelsBarVisibility.Never))
    End Sub

    ''' <summary>
    ''' Read only when a grid is created, so changing this or ShowDeveloperOptionsInGrids later
    ''' leaves existing grids as they are.
    ''' </summary>
    Public Property ShowSearchPanelInGrids As Boolean

    Public Property ShowDeveloperOptionsInGrids As Boolean

    ''' <summary>
    ''' Attached to each grid's FilterChanged while the grid is loaded, and also called directly
    ''' with the grid as sender after every rebind and when a grid unloads.
    ''' </summary>
    Public Property GridRowsChangedDelegate As RoutedEventHandler

    Public Property ExportStartedDelegate As EventHandler

    Public Property ExportFinishedDelegate As EventHandler

    ''' <summary>
    ''' The vertical star-height root stacks the panels and fills the control; with
    ''' ImmediatelyRemove, a closed panel leaves LayoutRoot.Items, so the indexes of the later
    ''' panels shift.
    ''' </summary>
    Public Sub New()
      Dim rootGroup As New LayoutGroup
      rootGroup.ItemHeight = New GridLength(1, GridUnitType.Star)
      rootGroup.Orientation = System.Windows.Controls.Orientation.Vertical
      Me.LayoutRoot = rootGroup
      Me.ClosingBehavior = ClosingBehavior.ImmediatelyRemove
    End Sub

    ''' <summary>
    ''' Last set of tables passed in; the Loaded handler reads it to find the table for a grid that
    ''' loads later.
    ''' </summary>
    Private Tables As IEnumerable(Of DataTable)

    Public Sub PopulateWithDataTables(dataTables As IEnumerable(Of DataTable))
      Tables = dataTables
      ' Invoke runs the update synchronously on the UI thread, so callers on other threads block
      ' until it finishes.
      Dispatcher.Invoke(Sub()
                          ' Trims trailing panels: with 5 panels and 3 tables, the last 2 are
                          ' removed; a Nothing table set removes them all.
                          Do While LayoutRoot.Items.Count > Tables.EmptyIfNull.Count
                            LayoutRoot.Remove(LayoutRoot.Items.Last)
                          Loop
                          If Tables IsNot Nothing Then
                            For n As Integer = 0 To Tables.Count - 1
                              If LayoutRoot.Items.Count > n Then
                                ' A panel that is not loaded yet is skipped here, because
                                ' GridLoadedDelegate binds its table when it loads.
                                If LayoutRoot.Items(n).IsLoaded Then
                                  ActualizarDataGrid(LayoutRoot.Items(n), Tables(n))
                                End If
                              Else
                                ' Items are appended in order, so the new panel lands at index n.
                                CrearNuevoDataGrid(Tables(n))
                              End If
                            Next
                            ' Three tables give a height of 420; with zero or one table, Height
                            ' takes the same binding that MinHeight uses.
                            If Tables.Count > 1 Then
                              Height = Tables.Count * 140
                            Else
                              SetBinding(HeightProperty, GetBindingExpression(MinHeightProperty).ParentBindingBase)
                            End If
                          End If
                        End Sub)
    End Sub

    ''' <summary>
    ''' Panels for tables with more than 8 rows, and the panel for the last table (matched by
    ''' reference), share the spare space. Other panels size to their content, so rows of 5, 20 and
    ''' 3 give Auto, Star and Star.
    ''' </summary>
    Private Sub ActualizarDataGrid(panel As LayoutPanel, dt As DataTable)
      If dt.Rows.Count > 8 OrElse dt Is Tables.LastOrDefault Then
        panel.ItemHeight = New GridLength(1, GridUnitType.Star)
      Else
        panel.ItemHeight = GridLength.Auto
      End If
      Dim grid = CType(CType(panel, ContentItem).Content, GridControl)
      grid.ItemsSource = dt
      If GridRowsChangedDelegate IsNot Nothing Then
        GridRowsChangedDelegate.Invoke(grid, New RoutedEventArgs())
      End If
    End Sub

    ''' <summary>
    ''' Runs each time a grid loads: subscribes the caller's delegates, then binds the table whose
    ''' index matches the grid's panel.
    ''' </summary>
    Private Sub GridLoadedDelegate(sender As Object, e As RoutedEventArgs)
      Dim grid As GridControl = sender
      Dim view = CType(grid.View, CronoTableView)
      If GridRowsChangedDelegate IsNot Nothing Then
        AddHandler grid.FilterChanged, GridRowsChangedDelegate
      End If
      If ExportStartedDelegate IsNot Nothing Then
        AddHandler view.ExportStartedEvent, ExportStartedDelegate
      End If
      If ExportFinishedDelegate IsNot Nothing Then
        AddHandler view.ExportFinishedEvent, ExportFinishedDelegate
      End If
      ' Finds the panel hosting this grid, treating every root item as a LayoutPanel.
      Dim panel = LayoutRoot.Items.Where(Function(p As LayoutPanel) CType(p, ContentItem).Content Is sender).FirstOrDefault
      Try
        Dim n As Integer = LayoutRoot.Items.IndexOf(panel)
        If Tables.Count >= n + 1 Then
          Dim dt As DataTable = Tables.ElementAt(n)
          ActualizarDataGrid(panel, dt)
        End If
      Catch ex As Exception
        Box(ex)
      End Try
    End Sub

    ''' <summary>
    ''' Undoes the subscriptions made on load, so a grid that loads again is not subscribed twice,
    ''' and tells the rows listener that this grid went away.
    ''' </summary>
    Private Sub GridUnloadedDelegate(sender As Object, e As RoutedEventArgs)
      Dim grid As GridControl = sender
      Dim view = CType(grid.View, CronoTableView)
      If GridRowsChangedDelegate IsNot Nothing Then
        RemoveHandler grid.FilterChanged, GridRowsChangedDelegate
        GridRowsChangedDelegate.Invoke(sender, New RoutedEventArgs())
      End If
      If ExportStartedDelegate IsNot Nothing Then
        RemoveHandler view.ExportStartedEvent, ExportStartedDelegate
      End If
      If ExportFinishedDelegate IsNot Nothing Then
        RemoveHandler view.ExportFinishedEvent, ExportFinishedDelegate
      End If
    End Sub

    ''' <summary>
    ''' Builds the panel, grid and view and adds them to the layout; the table is bound later, by
    ''' the Loaded handler.
    ''' </summary>
    Private Sub CrearNuevoDataGrid(dt As DataTable)
      Dim panel As New LayoutPanel()
      Dim grid As New GridControlFormatColumns()
      Dim view As New CronoTableView()
      ' Copied cells leave out the column headers.
      grid.ClipboardCopyMode = ClipboardCopyMode.ExcludeHeader
      view.ShowDeveloperOptions = ShowDeveloperOptionsInGrids
      If ShowSearchPanelInGrids Then
        view.Commands.ShowSearchPanel.Execute(False)
      Else
        view.Commands.HideSearchPanel.Execute(Nothing)
      End If
      grid.View = view
      AddHandler grid.Loaded, AddressOf GridLoadedDelegate
      AddHandler grid.Unloaded, AddressOf GridUnloadedDelegate
      CType(panel, ContentItem).Content = grid
      Me.LayoutRoot.Add(panel)
    End Sub

  End Class

End Namespace
