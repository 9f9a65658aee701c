' A WPF control that shows the outcome of a code action: its data tables in a dock layout, one tab
' per chart action, a message log, and commands to copy or save the SQL, results and messages. The
' static constructor loads the template and a chart template from one resource dictionary.
' OnApplyTemplate looks up the named parts Tabs, DockLayout and Logger and passes the three
' delegates to the dock layout. Setting Action calls UpdateResults, which clears earlier tabs,
' refills the tables and inserts chart tabs after the result tab.
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports System.Linq
Imports System.Resources
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports DorsaVel.Converters
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Core.Native
Imports DevExpress.Xpf.Docking
Imports DevExpress.Xpf.Grid
Imports DorsaVel.Paneles
Imports ValmeZo
Imports Sydadex.Sql

Namespace Controls
    Public Class TabsResult
        Inherits Control
        ''' <summary>
        ''' Loaded once for all instances; each chart tab gets its own copy of the content through
        ''' LoadContent.
        ''' </summary>
        Private Shared ReadOnly ChartTemplate As DataTemplate
        Public Shared ReadOnly ShowTabsProperty As DependencyProperty =
            DependencyProperty.Register("ShowTabs", GetType(Boolean), GetType(TabsResult))

        ''' <summary>
        ''' Defaults to True; a change only refreshes whether ShowResultLogCommand can execute.
        ''' </summary>
        Public Shared ReadOnly DisplayShowLogCommandProperty As DependencyProperty =
            DependencyProperty.Register("DisplayShowLogCommand", GetType(Boolean), GetType(TabsResult), New FrameworkPropertyMetadata(True, AddressOf OnDisplayShowLogCommandChanged))

        Public Shared ReadOnly SQLProperty As DependencyProperty =
            DependencyProperty.Register("SQL", GetType(String), GetType(TabsResult))

        Public Shared ReadOnly SelectedTabProperty As DependencyProperty =
            DependencyProperty.Register("SelectedTab", GetType(TabsResultItem), GetType(TabsResult))

        Public Shared ReadOnly ActionProperty As DependencyProperty =
            DependencyProperty.Register("Action", GetType(TelviZoCodeActionBase), GetType(TabsResult),
                New FrameworkPropertyMetadata(AddressOf OnActionChanged))

        ''' <summary>
        ''' Defaults to a fixed width of 600 pixels.
        ''' </summary>
        Public Shared ReadOnly ChartWidthProperty As DependencyProperty =
            DependencyProperty.Register("ChartWidth", GetType(GridLength), GetType(TabsResult), New FrameworkPropertyMetadata(New GridLength(600)))

        Shared Sub New()
            Dim dic As New ResourceDictionary With {
                    .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/TabsResultTemplate.xaml", UriKind.Absolute)}
            ' The dictionary entry keyed by this type becomes the default Template for every
            ' TabsResult that does not set one explicitly.
            TemplateProperty.OverrideMetadata(GetType(TabsResult), New FrameworkPropertyMetadata(dic(GetType(TabsResult))))

            ' The key "ChartTemplate" must exist in the same dictionary, or the cast fails when
            ' the type is first used.
            ChartTemplate = CType(dic("ChartTemplate"), DataTemplate)
        End Sub
        Public Property ShowTabs As Boolean
            Get
                Return CBool(GetValue(ShowTabsProperty))
            End Get
            Set
                SetValue(ShowTabsProperty, Value)
            End Set
        End Property

        Public Property DisplayShowLogCommand As Boolean
            Get
                Return CBool(GetValue(DisplayShowLogCommandProperty))
            End Get
            Set(ByVal value As Boolean)
                SetValue(DisplayShowLogCommandProperty, value)
            End Set
        End Property

        Private Shared Sub OnDisplayShowLogCommandChanged(ByVal tb As TabsResult, ByVal e As DependencyPropertyChangedEventArgs)
            tb.ShowResultLogCommand.RaiseCanExecuteChanged()
        End Sub

        Public Property SQL As String
            Get
                Return CStr(GetValue(SQLProperty))
            End Get
            Set(ByVal value As String)
                SetValue(SQLProperty, value)
            End Set
        End Property

        Public Property SelectedTab As TabsResultItem
            Get
                Dim tab As Object = GetValue(SelectedTabProperty)
                If tab Is Nothing Then Return Nothing
                Return CType(tab, TabsResultItem)
            End Get
            Set(ByVal value As TabsResultItem)
                SetValue(SelectedTabProperty, value)
            End Set
        End Property

        Public Property Action As TelviZoCodeActionBase
            Get
                Return CType(GetValue(ActionProperty), TelviZoCodeActionBase)
            End Get
            Set(ByVal value As TelviZoCodeActionBase)
                SetValue(ActionProperty, value)
            End Set
        End Property

        Public Property ChartWidth As GridLength
            Get
                Dim width As Object = GetValue(ChartWidthProperty)
                ' GridLength is a structure, so returning Nothing yields its default value, not a
                ' null.
                If width Is Nothing Then Return Nothing
                Return CType(width, GridLength)
            End Get
            Set(ByVal value As GridLength)
                SetValue(ChartWidthProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Rebuilding results uses the tab control and dock layout found in OnApplyTemplate, which
        ''' UpdateResults applies first.
        ''' </summary>
        Private Shared Sub OnActionChanged(ByVal tb As TabsResult, ByVal e As DependencyPropertyChangedEventArgs)
            tb.UpdateResults()
            tb.ShowResultLogCommand.RaiseCanExecuteChanged()
        End Sub

        ''' <summary>
        ''' These are copied into the dock layout only in OnApplyTemplate, so they must be set
        ''' before the template is applied; later assignments do not reach the layout.
        ''' </summary>
        Public Property GridRowsChangedDelegate As RoutedEventHandler
        Public Property ExportStartedDelegate As EventHandler
        Public Property ExportFinishedDelegate As EventHandler


        ''' <summary>
        ''' The command parameter is passed to ShowChartSydadexSql as a ChartAction, so the
        ''' parameter must be one.
        ''' </summary>
        Public ReadOnly Property ShowChartSydadexSqlCommand As New Comando(New Action(Of Object)(AddressOf ShowChartSydadexSql))
        Private Sub ShowChartSydadexSql(ByVal action As ValmeZo.ChartAction)
            PanelSql.Abrir(action.CronoSQL)

        End Sub
        Public ReadOnly Property CopyChartAsImageCommand As New Comando(New Action(Of Object)(AddressOf CopyChartAsImage))
        Private Sub CopyChartAsImage(ByVal action As ValmeZo.ChartAction)
            action.Chart.QuickChartUrl.Start()

        End Sub
        Public ReadOnly Property CopySQLCommand As New Comando(AddressOf CopySql)

        Private Sub CopySql()
            SystemClipboard.Copy(Me.SQL)
        End Sub
        Public ReadOnly Property SaveSQLCommand As New Comando(AddressOf SaveSQL)
        ''' <summary>
        ''' Nothing is written when the dialog returns no file; any exception while choosing or
        ''' writing is shown to the user rather than thrown.
        ''' </summary>
        Private Sub SaveSQL()
            Try
                Dim file As FileInfo
                Dim opt As New SaveFileDialogOptions() With {
                           .Extensions = {FileExtensions.sql}}
                file = SaveFileDialog.SelectFile(opt)
                If file IsNot Nothing Then
                    file.WriteText(Me.SQL)
                End If

            Catch ex As Exception
                UserInteraction.Box(ex)

            End Try
        End Sub
        Public Property CopyResultCommand As Comando = New Comando(AddressOf CopyResult)

        Private Sub CopyResult()
            Dim o = New DataObject
            ' Every table of the current Action goes into one DataObject with all copy formats.
            o.SetTables(Me.Action.Tables, CopyTypes.All)
            SystemClipboard.Copy(o)

        End Sub
        ''' <summary>
        ''' Enabled only while DisplayShowLogCommand is True and an Action is set; both property
        ''' callbacks raise CanExecuteChanged so the state follows them.
        ''' </summary>
        Public ReadOnly Property ShowResultLogCommand As New Comando(
            Sub()
                Me.Action.ShowLog()
            End Sub,
            Function()
                Return Me.DisplayShowLogCommand AndAlso Me.Action IsNot Nothing
            End Function)

        Public Property CopyMessagesCommand As New Comando(AddressOf CopyMessages)
        Private Sub CopyMessages()
            SystemClipboard.Copy(GetMessages)
        End Sub

        Private Function GetMessages() As String
            ' With no Action the null-conditional and EmptyIfNull yield no messages, so an empty
            ' text results; otherwise each message text takes one line.
            Return (CType(Me.Action, EngineAction)?.AllLogMessages).EmptyIfNull.Select(Function(msg) msg.Text).JoinLines
        End Function


        Private _Logger As ControlActionLog

        ''' <summary>
        ''' Depends on _Logger, which is found only when the template is applied.
        ''' </summary>
        Public Sub WriteMessage(ByVal message As String, ByVal style As MessageStyleEnum)
            _Logger.WriteLog(message, style)
        End Sub

        Public Sub ClearMessages()
            _Logger.ClearLogs()
        End Sub

        Private _DockLayout As DockLayoutDataTables
        Private _TabControl As DXTabControl

        Public Overrides Sub OnApplyTemplate()
            MyBase.OnApplyTemplate()
            ' The part names must match the template; the tab control's own template is applied at
            ' once so its items are ready to receive handlers.
            _TabControl = CType(MyBase.Template.FindName("Tabs", Me), DXTabControl)
            _TabControl.ApplyTemplate()
            AddHandler _TabControl.TabHiding, AddressOf Me.OnTabsHidding
            ' Only tabs present in the template get the right-click handler; every one of them
            ' must have a TextBlock header or the cast fails. Chart tabs added later have a text
            ' header and are not wired.
            For Each item As DXTabItem In _TabControl.Items
                Dim tb = CType(item.Header, TextBlock)
                AddHandler tb.MouseRightButtonDown, AddressOf Me.OnHeaderRigthButtonDown
            Next

            _DockLayout = CType(MyBase.Template.FindName("DockLayout", Me), DockLayoutDataTables)
            _DockLayout.GridRowsChangedDelegate = Me.GridRowsChangedDelegate
            _DockLayout.ExportStartedDelegate = Me.ExportStartedDelegate
            _DockLayout.ExportFinishedDelegate = Me.ExportFinishedDelegate
            _Logger = CType(MyBase.Template.FindName("Logger", Me), ControlActionLog)


        End Sub

        Private Sub RemoveCustomTabs()
            ' ToList takes a copy, so removing items does not change the collection being
            ' enumerated.
            For Each item In _TabControl.Items.ToList(Of DXTabItem)
                ' A tab is kept only when its Tag is a TabsResultItem that is not custom; tabs
                ' with any other Tag, or no Tag, are removed.
                If TypeOf item.Tag Is TabsResultItem Then
                    If Not CType(item.Tag, TabsResultItem).IsCustom Then
                        Continue For
                    End If
                End If
                _TabControl.Items.Remove(item)
            Next
        End Sub
        Private Sub UpdateResults()
            ' The tabs may still be collapsed (ShowTabs is set after Action), so the template is
            ' applied here. Old chart tabs must be removed before new ones are added, or each
            ' change of Action would pile up another set.
            Me.ApplyTemplate()
            Me.RemoveCustomTabs()
            ' With no Action, Nothing is passed as the table set.
            _DockLayout.PopulateWithDataTables(Me.Action?.Tables)
            Me.GenerateChartTabs()
        End Sub

        Private Sub GenerateChartTabs()
            ' No chart actions, or no Action, adds no tabs.
            For Each ca In (Me.Action?.ChartActions).EmptyIfNull

                Dim dateItem As New DXTabItem With {
                            .Header = ValmeZo.Language.Literals.Chart,
                            .Tag = TabsResultItem.CreateFromData(ca)}

                Dim grid As Grid = CType(ChartTemplate.LoadContent(), Grid)
                grid.DataContext = ca
                dateItem.Content = grid
                ' First throws if no tab is tagged TabsResultItem.Result, so the template must
                ' contain one.
                Dim res = _TabControl.Items.ToList(Of DXTabItem).First(Function(item) TabsResultItem.Result.Equals(CType(item, FrameworkElement).Tag))
                ' Selection is bound to SelectedTab and compared with this tab's own tag by
                ' AreEqualConverter, so the tab is selected when SelectedTab equals its tag.
                dateItem.SetBinding(SelectorItemBase(Of DXTabControl, DXTabItem).IsSelectedProperty, New Binding("SelectedTab") With {
                                    .Converter = AreEqualConverter.Singleton,
                                    .ConverterParameter = dateItem.Tag})
                ' Each chart tab goes directly after the result tab, so later charts land before
                ' earlier ones: with Result at index 0 and charts A then B, A goes to 1, then B to
                ' 1, giving Result, B, A.
                _TabControl.Items.Insert(_TabControl.Items.IndexOf(res) + 1, dateItem)
            Next
        End Sub


        ''' <summary>
        ''' Sums the visible rows of all grids; before the template is applied there are no grids
        ''' and the result is 0.
        ''' </summary>
        Public Function RowCount()
            If DataGrids.IsNullOrEmpty Then
                Return 0
            End If
            Return DataGrids.Sum(Function(dg) dg.VisibleRowCount)
        End Function

        ''' <summary>
        ''' Only top-level LayoutPanels of the layout root are read, and each panel's content is
        ''' cast to GridControl, so any other content would fail the cast.
        ''' </summary>
        Friend Function DataGrids() As IEnumerable(Of GridControl)
            If _DockLayout Is Nothing Then
                Return {}
            End If
            Return _DockLayout.LayoutRoot.Items.Where(Function(panel) TypeOf panel Is LayoutPanel).Select(Function(panel)
                                                                                                              Return CType(CType(panel, LayoutPanel).Content, GridControl)
                                                                                                          End Function)
        End Function

        Private Sub OnHeaderRigthButtonDown(ByVal sender As Object, ByVal e As MouseButtonEventArgs)
            ' The header's parent is taken as the tab; if either cast fails nothing is focused.
            Dim tab As TabItem = TryCast(TryCast(sender, TextBlock).Parent, TabItem)

            If tab IsNot Nothing Then
                tab.Focus()
            End If
        End Sub

        Private Sub OnTabsHidding(ByVal sender As Object, ByVal e As TabControlTabHidingEventArgs)
            ' The tab itself is never hidden; cancelling keeps every tab in place and ShowTabs is
            ' cleared instead.
            e.Cancel = True
            Me.ShowTabs = False
        End Sub

    End Class
End Namespace
