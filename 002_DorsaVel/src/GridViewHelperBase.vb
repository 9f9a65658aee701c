' Wraps a DevExpress grid view, passed in as an IGridView that must also be a GridDataViewBase,
' and supplies shared behaviour: default view property values, the column and cell context menus,
' filtering by a cell value, clipboard copies and exports. A view hands its grid menu event to
' OnShowGridMenu. That method first removes or rewires built-in items, then inserts column
' commands at the top of the menu and adds copy commands, and finally adds developer submenus when
' ShowDeveloperOptions is set. Menu items are rebuilt on every opening, but most of them point at
' Comando fields created once per helper. AllowChanges, ShowSearchControl, DataTable and the
' column lists are read live from the wrapped view, so the menus follow its current state.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Media
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Paneles
Imports DevExpress.Data
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports DevExpress.XtraPrinting
Imports DevExpress.Xpf.Ribbon
Imports Microsoft.VisualBasic.CompilerServices

''' <summary>
''' En vez de heredar el control de <see cref="GridView"/>, lo ideal sería crear una interfaz, pero no se pueden
''' implementar eventos en las interfaces a la hora de escribir este comentario... así que, ya que no puedo hacer
''' lo 'correcto', hago lo siguiente mejor: simulo una herencia OO usando este objeto
''' </summary>
Public Class GridViewHelperBase

    ''' <summary>
    ''' Name given to the "hide N columns" item, so other code can find that item by name.
    ''' </summary>
    Public Const HideMultipleColumnsItemName As String = "hideMultipleColumn"
    ''' <summary>
    ''' Changes the default values of these dependency properties for type T. Every instance of T
    ''' then starts read-only, with no auto-scroll on sorting, a search panel that has a find button
    ''' but no close button, list-style filter popups and formatted clipboard copies. WPF accepts
    ''' only one metadata override per type and property, so this must run once for each T.
    ''' </summary>
    Public Shared Sub OverrideViewMetadata(Of T As GridDataViewBase)()
        DataViewBase.AllowEditingProperty.OverrideMetadata(GetType(T), New FrameworkPropertyMetadata(False))
        DataViewBase.AutoScrollOnSortingProperty.OverrideMetadata(GetType(T), New FrameworkPropertyMetadata(False))
        DataViewBase.ShowSearchPanelFindButtonProperty.OverrideMetadata(GetType(T), New FrameworkPropertyMetadata(True))
        DataViewBase.ShowSearchPanelCloseButtonProperty.OverrideMetadata(GetType(T), New FrameworkPropertyMetadata(False))
        DataViewBase.ColumnFilterPopupModeProperty.OverrideMetadata(GetType(T), New FrameworkPropertyMetadata(ColumnFilterPopupMode.List))
        DataViewBase.ClipboardModeProperty.OverrideMetadata(GetType(T), New FrameworkPropertyMetadata(ClipboardMode.Formatted))
    End Sub

#Region "Acceso a controles / columnas"
    ''' <summary>
    ''' Held as IGridView, but the constructor guarantees it is also a GridDataViewBase, which View
    ''' and DataControl depend on.
    ''' </summary>
    Private _GridView As IGridView

    Public Property ShowSearchControl As Boolean
        Get
            Return GridView.ShowSearchControl
        End Get
        Set(value As Boolean)
            GridView.ShowSearchControl = value
        End Set
    End Property

    Public Property ShowDeveloperOptions As Boolean
        Get
            Return GridView.ShowDeveloperOptions
        End Get
        Set(value As Boolean)
            GridView.ShowDeveloperOptions = value
        End Set
    End Property

    Public ReadOnly Property DataTable As DataTable
        Get
            Return GridView.DataTable
        End Get
    End Property

    Public ReadOnly Property AllowChanges As Boolean
        Get
            Return GridView.AllowChanges
        End Get
    End Property

    Public ReadOnly Property Columns As IEnumerable(Of GridColumnBase)
        Get
            Return GridView.GridColumns
        End Get
    End Property
    ''' <summary>
    ''' Re-filtered each time it is enumerated. HideColumnCommand counts it to decide whether a
    ''' column may be hidden.
    ''' </summary>
    Public ReadOnly Property VisibleColumns As IEnumerable(Of GridColumnBase)
        Get
            Return Columns.Where(Function(col) col.Visible)
        End Get
    End Property

    Public ReadOnly Property DataControl As DataControlBase
        Get
            Return View.DataControl
        End Get
    End Property

    Public ReadOnly Property View As GridDataViewBase
        Get
            ' Converts the IGridView to GridDataViewBase. This works because the constructor has
            ' already checked the type.
            Return GridView
        End Get
    End Property

    Protected ReadOnly Property GridView As IGridView
        Get
            Return _GridView
        End Get
    End Property

#End Region

#Region "Constructors etc"

    Public Sub New(gv As IGridView)
        ' Any IGridView that does not derive from GridDataViewBase is rejected, because View,
        ' DataControl and the search commands all treat the wrapped object as one.
        If TypeOf gv IsNot GridDataViewBase Then Throw New NotImplementedException
        _GridView = gv
    End Sub

    ''' <summary>
    ''' Shows or hides the search panel to match the view's ShowSearchControl value. If the view has
    ''' no DataControl yet, it does nothing.
    ''' </summary>
    Public Shared Sub OnShowSearchControlChanged(ctv As GridDataViewBase, e As System.Windows.DependencyPropertyChangedEventArgs)
        If ctv.DataControl Is Nothing Then Exit Sub
        If ctv.Cast(Of IGridView).ShowSearchControl Then
            ctv.Commands.ShowSearchPanel.Execute(False)
        Else
            ctv.Commands.HideSearchPanel.Execute(Nothing)
        End If
    End Sub

#End Region

#Region "Increíbles manipulaciones del objeto GridMenuEventArgs"

    ''' <summary>
    ''' Turns the selected cells into their columns. Cells without a column are dropped, the rest
    ''' are ordered by VisibleIndex and duplicates are removed. For example, cells B2, A1 and B5
    ''' give [A, B]. ToList materialises the result, so callers can use Count, Contains and Single
    ''' without re-running the query, and can pass it where a List is expected.
    ''' </summary>
    Protected Function GetSelectedColumns() As IEnumerable(Of ColumnBase)
        Return GridView.GetSelectedTableCells().
           Select(Function(cell) New With {.cell = cell, .col = cell.GetColumn}).
           Where(Function(a) a.col IsNot Nothing).
           OrderBy(Function(a) a.col.VisibleIndex).
           Select(Function(a) a.col).
           Distinct.ToList
    End Function

    ''' <summary>
    ''' If the clicked column is not part of the selection, only the clicked column is returned.
    ''' With A and B selected, right-clicking C gives [C], and right-clicking B gives [A, B].
    ''' </summary>
    Protected Function GetSelectedColumns(menuInfo As GridMenuInfo) As IEnumerable(Of ColumnBase)
        Dim selectedColumns = GetSelectedColumns()
        If TypeOf menuInfo.Column Is ColumnBase AndAlso Not selectedColumns.Contains(menuInfo.Column) Then
            selectedColumns = {menuInfo.Column}.ToList
        End If
        Return selectedColumns
    End Function

    ''' <summary>
    ''' Replaces the built-in search panel command, so toggling always goes through the
    ''' ShowSearchControl property of the wrapped view.
    ''' </summary>
    Private ReadOnly SearchPanelCommand As Comando = New Comando(Sub() Me.MostrarOcultarSearchPanel())

    Private Sub ResetSearchCommand(e As GridMenuEventArgs)
        ' Single throws unless exactly one item is named "SearchPanel". It is only called for
        ' column-header menus when changes are allowed.
        e.Items.Single(Function(it) it.BarItemName.Equals("SearchPanel")).Command = SearchPanelCommand
    End Sub

    Private Sub MostrarOcultarSearchPanel()
        Me.ShowSearchControl = Not Me.ShowSearchControl
    End Sub

    ''' <summary>
    ''' Built-in items are removed through e.Customizations, which DevExpress applies to the menu,
    ''' while this class's own items are inserted straight into Menu.Items. Each Insert(0, ...)
    ''' pushes earlier items down, so the last group added ends up at the top.
    ''' </summary>
    Public Overridable Sub OnShowGridMenu(ByVal sender As Object, e As GridMenuEventArgs)
        If e.MenuType = GridMenuType.Column Then
            If AllowChanges Then
                ResetSearchCommand(e)
                e.Customizations.Add(New RemoveBarItemLinkAction() With {.ItemLinkName = "ItemColumnChooser"})
            End If
        End If

        ' In read-only mode, every BarItem whose command is not a Comando is queued for removal.
        ' That leaves only the items built by this class, plus separators, which are skipped
        ' explicitly.
        If Not AllowChanges Then
            With e.MenuInfo.Menu
                Dim lista = .Items.Where(Function(item) TypeOf item Is BarItem AndAlso TryCast(TryCast(item, BarItem).Command, Comando) Is Nothing).Select(Function(item) TryCast(item, BarItem)).ToList
                For Each item In lista
                    If TypeOf item Is BarItemSeparator Then Continue For
                    e.Customizations.Add(New RemoveBarItemLinkAction() With {.ItemLinkName = item.Name})
                Next
            End With
        End If

        'comandos del menu
        If e.MenuInfo.Column IsNot Nothing Then
            ' Header and other non-cell menus get single-column commands for the clicked column.
            ' Cell menus are handled below, based on the selection.
            If e.MenuType <> GridMenuType.RowCell Then
                AddSingleColumnCommands(e, e.MenuInfo.Column)
            End If
        End If

        If e.MenuType = GridMenuType.RowCell Then
            Dim selectedColumns = GetSelectedColumns(e.MenuInfo)
            ' Exactly one selected column gives the single-column commands. Zero or several go to
            ' the multi-column branch, which receives the List built by GetSelectedColumns.
            If selectedColumns.Count = 1 Then
                AddSingleColumnCommands(e, selectedColumns.Single)
            Else
                AddMultipleColumnsCommands(selectedColumns, e.MenuInfo.Menu)
            End If
            AddCopyValuesCommand(e)
        ElseIf e.MenuType = GridMenuType.TotalSummary Then
            OnTotalSummaryMenu(e.MenuInfo)
        End If

        ' Developer items are added last, so their Insert(0, ...) calls place them above
        ' everything else.
        If ShowDeveloperOptions Then AddDeveloperCommands(e)
    End Sub

#Region "Por culpa de una asquerosidad de devexpress, esto hay que hacerlo asi"
    ''' <summary>
    ''' The items are inserted at 0 in reverse, so the final top-down order is column selector,
    ''' column chooser, hide/show, separator, then the existing items.
    ''' </summary>
    Protected Overridable Sub AddSingleColumnCommands(ByVal e As GridMenuEventArgs, ByVal col As ColumnBase)
        If Me.AllowChanges Then
            With e.MenuInfo.Menu.Items
                .Insert(0, New BarItemSeparator)
                .Insert(0, NewHideColumnBarItem(e, col))
                .Insert(0, NewColumnChooserBarItem)
                .Insert(0, NewColumnSelectorBarItem)
            End With
        End If
    End Sub

    ''' <summary>
    ''' Selector, chooser and "hide N" go on top through the same reverse insertion, and the three
    ''' copy entries are appended at the bottom. All three copy entries share CopyCommand and differ
    ''' only in the CopyTypes value passed as CommandParameter.
    ''' </summary>
    Protected Overridable Sub AddMultipleColumnsCommands(ByVal columns As List(Of ColumnBase), ByVal menu As DataControlPopupMenu)
        Dim target As BarButtonItem
        If Me.AllowChanges Then
            Dim item As BarItem = NewHideMultipleColumnsBarItem(columns)
            menu.Items.Insert(0, item)

            item = NewColumnChooserBarItem()
            menu.Items.Insert(0, item)

            item = NewColumnSelectorBarItem()
            menu.Items.Insert(0, item)
        End If

        menu.Items.Add(New BarItemSeparator)

        target = New BarButtonItem
        target.Content = Language.Literals.CopyAsTable
        target.Command = CopyCommand
        target.CommandParameter = CopyTypes.Html
        menu.Items.Add(target)

        target = New BarButtonItem
        target.Content = Language.Literals.CopyAsImage
        target.Command = CopyCommand
        target.CommandParameter = CopyTypes.Image
        menu.Items.Add(target)

        target = New BarButtonItem
        target.Content = Language.Literals.CopyAsText
        target.Command = CopyCommand
        target.CommandParameter = CopyTypes.Text
        menu.Items.Add(target)
    End Sub

    Protected Function NewHideMultipleColumnsBarItem(columns As List(Of ColumnBase)) As BarItem
        ' The command captures the list it is given, so it hides the columns selected when the
        ' menu opened, even if the selection changes before the click. The caption shows the
        ' count; for example, three columns fill 3 into the literal.
        Dim t As New BarButtonItem With
              {
                  .Name = HideMultipleColumnsItemName,
                  .Content = String.Format(Language.Literals.HideParenthesesParameterColumns, columns.Count),
                  .Command = New Comando(Sub() columns.ForEach(Sub(c) c.Visible = False))
              }
        Return t
    End Function

#End Region

    ''' <summary>
    ''' Column menus get an item that copies the field name. Cell menus get Select and Exclude
    ''' filters for the clicked cell's value at positions 0 and 1. The Export submenu and then the
    ''' Table submenu are inserted at 0, so Table ends above Export, which sits above the rest.
    ''' </summary>
    Protected Sub AddDeveloperCommands(e As GridMenuEventArgs)
        If e.MenuType = GridMenuType.Column Then
            Dim copyNameItem As New BarButtonItem
            With copyNameItem
                .Name = "copiarNombre"
                .Content = Language.Literals.CopyName
                ' The clicked column is stored as CommandParameter when the menu opens, so the
                ' click copies that column's FieldName.
                .Command = New Comando(Sub(c As ColumnBase) Call New Action(Of ColumnBase)(Sub(x) SystemClipboard.Copy(x.FieldName)).Invoke(c))
                .CommandParameter = e.MenuInfo.Column
            End With
            e.MenuInfo.Menu.Items.Insert(0, copyNameItem)
        ElseIf e.MenuType = GridMenuType.RowCell Then
            Dim col = e.MenuInfo.Column
            ' Reads the raw value from the row's DataRowView by FieldName, not the displayed text.
            ' The row object must be a DataRowView for this cast to work.
            Dim value = DirectCast(TryCast(e.MenuInfo, GridCellMenuInfo).Row.Row, DataRowView)(col.FieldName)
            e.MenuInfo.Menu.Items.Insert(0, FilterInGridBarItem(Language.Literals._Select, col, value, OperatorType.Equals, e.MenuInfo))
            e.MenuInfo.Menu.Items.Insert(1, FilterInGridBarItem(Language.Literals.Exclude, col, value, OperatorType.NotEquals, e.MenuInfo))
        End If

        Dim dbExport As New BarSubItem
        dbExport.Content = Language.Literals.Export
        dbExport.AssignUniqueName(CStr(dbExport.Content))
        dbExport.Items.Add(PrintCommand.CrearBarItem)
        dbExport.Items.Add(ExportPDFCommand.CrearBarItem)
        dbExport.Items.Add(ExportXLSXCommand.CrearBarItem)
        dbExport.Items.Add(ExportCSVCommand.CrearBarItem)
        dbExport.Items.Add(ExportRTFCommand.CrearBarItem)
        dbExport.Items.Add(ExportHTMLCommand.CrearBarItem)
        dbExport.Items.Add(ExportXPSCommand.CrearBarItem)
        e.MenuInfo.Menu.Items.Insert(0, dbExport)

        AddDeveloperTableCommands(e)
    End Sub

    ''' <summary>
    ''' Builds a literal for a filter criteria string. Dates become #...# in invariant culture,
    ''' strings are single-quoted with embedded quotes doubled (O'Neil becomes 'O''Neil'), and other
    ''' values use ToString.
    ''' </summary>
    Public Shared Function FormatValueStringForFilter(value As Object) As String
        Dim time As Date
        If TypeOf value Is Date Then
            time = CDate(value)
            Return String.Format("#{0}#", time.ToString(System.Globalization.CultureInfo.InvariantCulture))
        ElseIf TypeOf value Is String Then
            Return String.Format("'{0}'", CStr(value).Replace("'", "''"))
        Else
            Return value.ToString
        End If
    End Function

    ''' <summary>
    ''' The caption uses the column's formatted display value, while the filter itself uses the raw
    ''' value.
    ''' </summary>
    Protected Function FilterInGridBarItem(displayCaption As String, column As ColumnBase, value As Object, operador As OperatorType, menu As GridMenuInfo) As BarItem
        Dim addition = ExtensionesDeGridColumn.FormatValue(column, value)
        ' A DBNull cell switches Equals to IsNull and NotEquals to IsNotNull, so the filter tests
        ' for null rather than comparing with a literal.
        If value Is DBNull.Value Then
            If operador = OperatorType.Equals Then operador = OperatorType.IsNull
            If operador = OperatorType.NotEquals Then operador = OperatorType.IsNotNull
        End If

        ' The operator's pattern is lowercased and filled with the bracketed field name and the
        ' literal. For example, field Name with value O'Neil gives [Name] and 'O''Neil' as the two
        ' arguments.
        Dim initialFilter = String.Format(operador.Pattern.ToLower, String.Format("[{0}]", column.FieldName), FormatValueStringForFilter(value))
        Dim controlFilter = initialFilter
        Dim current = menu.DataControl.FilterString
        ' The combined form joins the view's current filter and the new condition with And. Both
        ' strings are fixed when the menu opens, so the captured current filter is the one in
        ' force at that moment.
        If Not current.IsNullOrEmpty Then controlFilter = String.Format("{0} And {1}", current, initialFilter)

        Dim b As New BarButtonItem
        ' The name comes from the enum, for example EqualsValor or IsNullValor.
        b.Name = String.Format("{0}Valor", operador.ToString)
        b.Content = displayCaption & " " & addition
        b.Command = New Comando(Sub()
                                    ' Holding Ctrl while clicking narrows the existing filter; a
                                    ' plain click replaces it.
                                    menu.DataControl.FilterString = If(Device.IsControlKeyDown, controlFilter, initialFilter)
                                End Sub)
        Return b
    End Function

    ''' <summary>
    ''' Builds the Table submenu of copy and statistics commands, plus a toggle for ShowTotalSummary
    ''' on the view.
    ''' </summary>
    Protected Sub AddDeveloperTableCommands(e As GridMenuEventArgs)
        Dim table = New BarSubItem
        table.Content = Language.Literals.Table
        table.AssignUniqueName(CStr(table.Content))
        table.Items.Add(CopyResultCommand.CrearBarItem)
        table.Items.Add(CopyCreateTableCommand.CrearBarItem)
        table.Items.Add(CopyColumnsCommand.CrearBarItem)
        table.Items.Add(CopyColumnsSeparatelyCommand.CrearBarItem)
        table.Items.Add(ResultStatisticsCommand.CrearBarItem)
        table.Items.Add(New BarItemSeparator)
        table.Items.Add(NewChangeBooleanPropertyBarItem(Language.Literals.ShowSummations, DXFunctions.CargarImagenDevExpress("data", "Summary_16x16.png"), DataViewBase.ShowTotalSummaryProperty))
        table.Items.Add(New BarItemSeparator)
        e.MenuInfo.Menu.Items.Insert(0, table)
    End Sub
    ''' <summary>
    ''' Puts the "copy cell" submenu just above the first item that uses CopyCommand, which the
    ''' multi-column path adds. Failing that, it goes above the column chooser item; otherwise it is
    ''' appended after a new separator.
    ''' </summary>
    Private Sub AddCopyValuesCommand(e As GridMenuEventArgs)
        With e.MenuInfo.Menu
            Dim ColumnChooserItem = .Items.FirstOrDefault(Function(bi As BarItem) bi.Command Is ColumnChooserCommand)
            Dim CopyItem = .Items.FirstOrDefault(Function(bi As BarItem) bi.Command Is CopyCommand)
            If CopyItem IsNot Nothing Then
                .Items.Insert(.Items.IndexOf(CopyItem), NewCopyCellTextBarItem)
            ElseIf ColumnChooserItem IsNot Nothing Then
                .Items.Insert(.Items.IndexOf(ColumnChooserItem), NewCopyCellTextBarItem)
            Else
                .Items.Add(New BarItemSeparator)
                .Items.Add(NewCopyCellTextBarItem)
            End If
        End With
    End Sub
    ''' <summary>
    ''' Empty hook that subclasses override; OnShowGridMenu calls it for total-summary menus.
    ''' </summary>
    Public Overridable Sub OnTotalSummaryMenu(menu As GridMenuInfo)
    End Sub
#End Region

#Region "Comandos (botones) genericos"

    ''' <summary>
    ''' Toggles a boolean dependency property on the view by reading its value, negating it and
    ''' writing it back.
    ''' </summary>
    Private Function NewChangeBooleanPropertyBarItem(commandName As String, icon As ImageSource, dp As DependencyProperty)
        Return DXFunctions.CrearBarItem(New Comando(commandName, Sub() View.SetValue(dp, Not View.GetValue(dp)), Nothing) With {.Icono = icon})
    End Function

    Private Sub ChangeColumnVisibility(column As ColumnBase, visible As Boolean)
        If column IsNot Nothing Then column.Visible = visible
    End Sub

    ''' <summary>
    ''' When more than one column is selected, the "hide N columns" item is used instead. Otherwise
    ''' a visible column gets a Hide item and a hidden one gets a Show item, both carrying the
    ''' column as CommandParameter.
    ''' </summary>
    Protected Function NewHideColumnBarItem(menu As GridMenuEventArgs, col As ColumnBase) As BarItem
        Dim selectedColumns = GetSelectedColumns(menu.MenuInfo)
        If selectedColumns.Count > 1 Then Return NewHideMultipleColumnsBarItem(selectedColumns)

        If col.Visible = True Then
            Dim hideItem As New BarButtonItem
            With hideItem
                .Command = HideColumnCommand
                .Content = HideColumnCommand.Name
                .AssignUniqueName(CStr(.Content))
                .CommandParameter = col
            End With
            Return hideItem
        Else
            Dim showItem As New BarButtonItem
            With showItem
                .Command = ShowColumnCommand
                .Content = ShowColumnCommand.Name
                .AssignUniqueName(CStr(.Content))
                .CommandParameter = col
            End With
            Return showItem
        End If
    End Function

    Protected Function NewColumnChooserBarItem() As BarItem
        Dim result = New BarButtonItem
        result.Command = ColumnChooserCommand
        result.Content = Language.Literals.ShowColumnSelector
        result.AssignUniqueName(CStr(result.Content))
        ' Appends how many columns are in the chooser, for example "(3)", and leaves the caption
        ' plain when there are none.
        If View.ColumnChooserColumns.Count > 0 Then
            result.Content = String.Format("{0} ({1})", result.Content, View.ColumnChooserColumns.Count)
        End If
        Return result
    End Function

    ''' <summary>
    ''' One check item per column. Each item uses the column as its DataContext and binds IsChecked
    ''' to the column's Visible property, so its check mark follows the column's visibility.
    ''' </summary>
    Private Function NewColumnSelectorBarItem() As BarSubItem
        Dim result = New BarSubItem
        result.Content = Language.Literals.Columns
        result.AssignUniqueName(CStr(result.Content))
        For Each column In Columns
            Dim submenuItem = New BarCheckItem() With {.Content = column.HeaderCaption}
            submenuItem.AssignUniqueName(CStr(submenuItem.Content))
            submenuItem.DataContext = column
            submenuItem.SetBinding(BarCheckItem.IsCheckedProperty, New Binding("Visible"))
            result.Items.Add(submenuItem)
        Next
        Return result
    End Function

    Protected Function NewCopyCellTextBarItem() As BarSubItem
        Dim result = New BarSubItem With {.Content = Language.Literals.CopyCell}
        result.AssignUniqueName(CStr(result.Content))

        ' For the chosen column, takes that field's value from each selected row, converts it to
        ' text (null-safe) and joins the results as lines on the clipboard. EmptyIfNull covers a
        ' missing row list.
        Dim commandAction As System.Action(Of GridColumnBase) =
            Sub(col) SystemClipboard.Copy(
              Sydadex.Sql.ExtensionesDeEnumerable.JoinLines(
                 ExtensionesDeGridControl.GetSelectedRows(DataControl).
                 EmptyIfNull.
                 Select(Function(row) row(col.FieldName)?.ToString)
              )
            )
        ' A single Comando serves every column entry; each entry supplies its own column through
        ' CommandParameter.
        Dim command = New Comando(commandAction)

        For Each col In Columns
            Dim colItem As New BarCheckItem() With {.Content = col.HeaderCaption}
            colItem.AssignUniqueName(CStr(colItem.Content))
            colItem.CommandParameter = col
            colItem.Command = command
            result.Items.Add(colItem)
        Next

        Return result
    End Function

    ''' <summary>
    ''' Copies the whole DataTable in every format, regardless of selection or filter.
    ''' </summary>
    Private Sub CopyResult()
        Dim args As New DataObject
        args.SetTable(DataTable, CopyTypes.All)
        SystemClipboard.Copy(args)
    End Sub

    Private Sub CopyCreateTable()
        SystemClipboard.Copy(CreateTableBuilder.GetCreateTable(DataTable, "XXXXX".ToIdentifier))
    End Sub

    ''' <summary>
    ''' Copies the DataTable's column names, each passed through EncorchetaSiToca, joined with the
    ''' given separator.
    ''' </summary>
    Private Sub CopyColumns(ByVal separador As String)
        Dim columnNames As List(Of String) = Aggregate c In DataTable.Columns
                                             Let column = CType(c, DataColumn)
                                             Select column.ColumnName.EncorchetaSiToca Into ToList
        SystemClipboard.Copy(String.Join(separador, columnNames).TrimEnd(","))
    End Sub

    ''' <summary>
    ''' Si las columnas o las filas no están seleccionadas, entonces se copian TODAS
    ''' </summary>
    Protected Overridable Function CreateDataObjectToCopy(copyType As CopyTypes) As DataObject
        ' With no selected cells, every column is used; with no selected rows, every row is used.
        ' For example, with nothing selected, the whole grid is copied. Columns with an empty
        ' FieldName are skipped before being mapped to DataTable columns by name.
        Dim result = New DataObject
        Dim tabla = DataTable

        Dim selectedColumns = GetSelectedColumns()
        Dim rows = DataControl.GetSelectedRows

        If selectedColumns.Count = 0 Then selectedColumns = Me.Columns
        If rows.Count = 0 Then rows = DataControl.GetAllRows

        Dim datacolumns = From col In selectedColumns
                          Where Not col.FieldName.IsNullOrEmpty
                          Select tabla.Columns(col.FieldName)
        result.SetTable(datacolumns, rows, copyType)

        Return result
    End Function

    ''' <summary>
    ''' Copia las filas seleccionadas, las columnas seleccionadas y el tipo indicado
    ''' </summary>
    Public Sub CopySelection(ByVal copyType As CopyTypes)
        SystemClipboard.Copy(CreateDataObjectToCopy(copyType))
    End Sub

    Private Sub ResultStatistics()
        VentanaBase.MostrarVentana(New PanelDataTableStatistics(DataTable))
    End Sub

    ''' <summary>
    ''' Forwards the wrapped view's start and finish notifications, so listeners hear about the
    ''' export on both sides.
    ''' </summary>
    Public Sub Export(extension As FileExtensions, methodName As String)
        ExtensionesDeGridViewBase.Export(View, extension, methodName, AddressOf GridView.RaiseExportStarted, AddressOf GridView.RaiseExportFinished)
    End Sub

    ''' <summary>
    ''' CanExecute requires more than one visible column, so the last visible column cannot be
    ''' hidden and its Hide item is disabled.
    ''' </summary>
    Protected ReadOnly HideColumnCommand As New Comando(Language.Literals.Hide, Sub(c) ChangeColumnVisibility(c, False), Function(column As GridColumn) VisibleColumns.Count > 1)
    Protected ReadOnly ShowColumnCommand As New Comando(Language.Literals.Display, Sub(c) ChangeColumnVisibility(c, True), Nothing)
    Protected ReadOnly ColumnChooserCommand As New Comando(Sub() View.ShowColumnChooser)
    ''' <summary>
    ''' Each menu item sets its own CopyTypes value (Html, Image or Text) as the parameter for this
    ''' shared command.
    ''' </summary>
    Private ReadOnly CopyCommand As New Comando(Sub(a) CopySelection(a))
    Public ReadOnly CopyResultCommand As New Comando(Language.Literals.CopyResult, Sub() CopyResult, Nothing)
    Private ReadOnly CopyCreateTableCommand As New Comando(Language.Literals.CopySuggestedCreateTable, Sub() CopyCreateTable, Nothing)
    Private ReadOnly CopyColumnsCommand As New Comando(Language.Literals.CopyFieldList, Sub() CopyColumns(vbNewLine), Nothing)
    Private ReadOnly CopyColumnsSeparatelyCommand As New Comando(Language.Literals.CopyCommaSeparatedFieldList, Sub() CopyColumns("," & vbNewLine), Nothing)
    Private ReadOnly ResultStatisticsCommand As New Comando(Language.Literals.StatisticsOfTheResult, Sub() ResultStatistics, Nothing)
    Private ReadOnly PrintCommand As New Comando(Language.Literals.Print, Sub() View.Print, Nothing) With {.Icono = DXFunctions.CargarImagenDevExpress("print", "Print_16x16.png")}
    Private ReadOnly ExportPDFCommand As New Comando("PDF", Sub() Export(FileExtensions.Pdf, NameOf(DataViewBase.ExportToPdf)), Nothing) With {.Icono = DXFunctions.CargarImagenDevExpress("export", "ExportToPDF_16x16.png")}
    Private ReadOnly ExportRTFCommand As New Comando("RTF", Sub() Export(FileExtensions.Rtf, NameOf(DataViewBase.ExportToRtf)), Nothing) With {.Icono = DXFunctions.CargarImagenDevExpress("export", "ExportToRTF_16x16.png")}
    Private ReadOnly ExportCSVCommand As New Comando("CSV", Sub() Export(FileExtensions.Csv, NameOf(DataViewBase.ExportToCsv)), Nothing) With {.Icono = DXFunctions.CargarImagenDevExpress("export", "ExportToCSV_16x16.png")}
    Private ReadOnly ExportHTMLCommand As New Comando("HTML", Sub() Export(FileExtensions.Html, NameOf(DataViewBase.ExportToHtml)), Nothing) With {.Icono = DXFunctions.CargarImagenDevExpress("export", "ExportToHTML_16x16.png")}
    Private ReadOnly ExportXLSXCommand As New Comando("Excel", Sub() Export(FileExtensions.Xlsx, NameOf(DataViewBase.ExportToXlsx)), Nothing) With {.Icono = DXFunctions.CargarImagenDevExpress("export", "ExportToXLSX_16x16.png")}
    ''' <summary>
    ''' XPS uses its own ExportXPS call and does not go through Export, so the start and finish
    ''' notifications are not raised.
    ''' </summary>
    Private ReadOnly ExportXPSCommand As New Comando("XPS", Sub() ExtensionesDeGridViewBase.ExportXPS(View), Nothing) With {.Icono = DXFunctions.CargarImagenDevExpress("export", "ExportToXPS_16x16.png")}

#End Region

End Class
