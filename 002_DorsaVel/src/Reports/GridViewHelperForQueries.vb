' Extends a DevExpress grid helper for grids whose columns carry a QueryColumnViewModel as
' DataContext, so the grid and the underlying query stay in step. Ctrl+clicking headers keeps
' column selection flags and view selection together. Header drags are turned into moves of the
' query's Columns collection, and cell double clicks show the cell text in a way chosen per
' column. Context menus are rewritten with the column model's own items, multi-column
' format/enable/disable/hide/delete entries, and select/exclude filters for the clicked cell
' value. OverrideColumnMetadata must be called once per column type for renamed columns to carry
' their format conditions along.
Imports System.Windows
Imports System.Windows.Media
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports DevExpress.Xpf.Grid
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace Reports
''' <summary>
''' Extensiones de funcionalidad para componentes GridView o TreeList que contienen la estructura y los datos de una <see cref="Query"/>.
''' </summary>
Public Class GridViewHelperForQueries
    Inherits GridViewHelperBase

    ''' <summary>
    ''' Light gray for ordinary columns and darker gray for disabled ones; both are shared static
    ''' instances, frozen by the static constructor below.
    ''' </summary>
    Public Shared ReadOnly DefaultColumnBackGroundColorBrush As SolidColorBrush = New SolidColorBrush(Color.FromRgb(232, 232, 232))
    Public Shared ReadOnly DisabledColumnBackGroundColorBrush As SolidColorBrush = New SolidColorBrush(Color.FromRgb(200, 200, 200))

    ''' <summary>
    ''' Freezing makes both brushes immutable, so they can be shared by every grid and used from any
    ''' thread; changing their Color afterwards throws.
    ''' </summary>
    Shared Sub New()
        DefaultColumnBackGroundColorBrush.Freeze()
        DisabledColumnBackGroundColorBrush.Freeze()
    End Sub

    ''' <summary>
    ''' Hooks OnColumnFieldNamePropertyChanged into FieldName changes for columns of type T only;
    ''' WPF rejects a second override for the same type, so call this once per column type.
    ''' </summary>
    Public Shared Sub OverrideColumnMetadata(Of T As GridColumnBase)()

        'Si se cambia el FieldName de una columna, hay que asegurarse de que cualquier FormatCondition que estuviera animada, deje de estarlo.
        ColumnBase.FieldNameProperty.OverrideMetadata(GetType(T),
                                                      New FrameworkPropertyMetadata(AddressOf OnColumnFieldNamePropertyChanged))

    End Sub

    ''' <summary>
    ''' Renames every format condition of a table view whose FieldName equals the old field name.
    ''' For example, if a column's FieldName goes from "Amount" to "Total", a condition on "Amount"
    ''' becomes a condition on "Total". Views that are not ITableView are left alone.
    ''' </summary>
    Private Shared Sub OnColumnFieldNamePropertyChanged(col As GridColumnBase, e As DependencyPropertyChangedEventArgs)

        If TypeOf col.View Is ITableView Then
            Dim view = CType(col.View, ITableView)
            For Each fc In view.FormatConditions
                If fc.FieldName = e.OldValue Then
                    fc.FieldName = CStr(e.NewValue)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' True only while OnColumnHeaderClick rewrites the IsSelected flags of all columns, false the
    ''' rest of the time.
    ''' </summary>
    Public ReadOnly Property IsSelectingColumns As Boolean

    Public Sub New(view As IGridView)
        MyBase.New(view)
    End Sub

#Region "Selección de columnas"

    ''' <summary>
    ''' Only Ctrl+click changes anything; isShift is not used here. The clicked column is toggled in
    ''' the view, then every column's IsSelected flag is set from the same list. For example, with A
    ''' and B selected, Ctrl+clicking B leaves only A selected.
    ''' </summary>
    Public Overridable Sub OnColumnHeaderClick(column As ColumnBase, isShift As Boolean, isCtrl As Boolean)

        If isCtrl Then
            _IsSelectingColumns = True
            ' Snapshot taken before the toggle, so the list reflects the state the click is
            ' changing.
            Dim currentSelectedColumns As List(Of GridColumnBase) = Columns.Where(Function(c As IGridColumnView) c.IsSelected).ToList()
            If currentSelectedColumns.Contains(column) Then
                View.UnselectColumn(column)
                currentSelectedColumns.Remove(column)
            Else
                View.SelectColumn(column)
                currentSelectedColumns.Add(column)
            End If
            ' Columns that are not in the list are explicitly cleared, so flags left over from
            ' earlier selections do not survive.
            For Each c As IGridColumnView In Me.Columns
                c.IsSelected = currentSelectedColumns.Contains(c)
            Next
            _IsSelectingColumns = False

        End If

    End Sub

    Public Sub HandleGroupMoveAction(source As ColumnBase, newVisibleIndex As Integer, moveFrom As HeaderPresenterType, moveTo As HeaderPresenterType)

        ' Only moves that end in the header area and belong to a query column are synchronised;
        ' moves to other presenters are ignored.
        If moveTo = HeaderPresenterType.Headers AndAlso TypeOf source.DataContext Is QueryColumnViewModel Then
            Dim col = CType(source.DataContext, QueryColumnViewModel)
            'Dado que vamos a pasar manualmente cada una de las columnas a un NuevoIndexVisible, sólo hay que gestionar este evento 
            'cuando el movimiento no se produce por un cambio dentro de la colección, sino, a través de RowMove/ColumnMove, Drag&Drop normal...
            If Not col.Columns.IsCollectionBeingModified Then
                EnsureColumnCorrectIndex(col, newVisibleIndex, moveFrom)
            End If
        End If

    End Sub

    ''' <summary>
    ''' El método <List>AssignCroHeaders</see> no asigna la <see cref="QueryColumn.NuevoIndexVisible"/>.
    ''' Este método arregla eso, y deja las propiedades </see>VisibleIndexCalculated</see>
    ''' y <see cref="QueryColumn.NuevoIndexVisible"/>, como tienen que estar:
    ''' La primera, con el valor que diga el GridControl (reflejo del valor mostrado), y la segunda, con el valor que
    ''' debe tomar, pasando el método <see cref="QueryColumnHelper.NuevoIndexVisible(IEnumerable(Of QueryColumn), Integer)"/>.
    ''' </summary>
    Protected Overridable Sub EnsureColumnCorrectIndex(col As QueryColumnViewModel, newVisibleIndex As Integer, moveFrom As HeaderPresenterType)

        ' The grid's target index counts the moved column's own old slot. When moving right that
        ' slot frees up, so the target drops by one: from 2 to a reported 5 gives 4. From 5 to 1
        ' stays 1.
        Dim oldIndex = col.VisibleIndexCalculated

        If newVisibleIndex > oldIndex Then
            newVisibleIndex -= 1
        End If

        ' Skips moves that land where the column already is and targets outside 0..Count-1.
        If newVisibleIndex <> oldIndex AndAlso newVisibleIndex >= 0 AndAlso newVisibleIndex < col.Columns.Count Then

            ' NuevoIndexVisible turns the visible position into a position in the full Columns
            ' collection, which may also hold hidden columns.
            col.Columns.Move(col.Columns.IndexOf(col.Column), col.Columns.NuevoIndexVisible(newVisibleIndex))
            'Me queda la última duda de esta instrucción. El control GridControl está ocultando las columnas ocultas. 
            'Y esto puede causar problemas al pasar por el InsertLink1_Click.
            'Si la columna que se está moviendo está oculta, es posible que el NuevoIndexVisible ya no refleje el
            'indice visible, con lo que podría causar problemas.
            'Sin embargo, como el mecanismo de ocultación y envio al CustomizationForm NO desplaza el resto de columnas,
            'no me preocupa esta situación, porque el NuevoIndexVisible del TableControl (que tiene los verdaderos ocultos)
            'sigue siendo válido.

        End If

    End Sub

#End Region

#Region "Interacción"

    ''' <summary>
    ''' Acts only on a data cell (RowHandle &gt;= 0) of a query column whose double-click action is
    ''' not None. Any exception, including a failed cast when the DataContext is another type, is
    ''' reported through ExcepcionSilenciosa instead of propagating.
    ''' </summary>
    Public Sub OnRowDoubleClick(sender As Object, e As RowDoubleClickEventArgs)
        Try
            Dim column = e.HitInfo.Column
            ' CType of Nothing gives Nothing, so a click outside any column simply does nothing.
            Dim col = CType(column?.DataContext, QueryColumnViewModel)
            If col IsNot Nothing AndAlso e.HitInfo.RowHandle >= 0 AndAlso col.CellDoubleClickAction <> CellDoubleClickAction.None Then
                Dim text = GridView.GetCellText(e.HitInfo.RowHandle, column.ActualVisibleIndex)
                If text IsNot Nothing Then
                    ShowCellText(text, col.CellDoubleClickAction)
                End If
            End If
        Catch ex As Exception
            ex.ExcepcionSilenciosa()
        End Try

    End Sub

    ''' <summary>
    ''' ShowText opens an in-app panel with wrapping and no horizontal scroll bar. The other actions
    ''' write the text to a new temporary file: .txt started with its associated program, .txt with
    ''' the Markdown-transformed text, or .html opened with the text editor. Any other value does
    ''' nothing.
    ''' </summary>
    Public Shared Sub ShowCellText(text As String, showMode As CellDoubleClickAction)

        Select Case showMode
            Case CellDoubleClickAction.ShowText
                PanelTexto.Show(text, New PanelTextOptions() With {.UseTextWrap = True, .ShowHorizontalScrollBar = False})
            Case CellDoubleClickAction.OpenWithTextEditor
                Dim f = TempDirectory.GetTempFile(FileExtensions.txt)
                f.WriteText(text)
                f.Start()
            Case CellDoubleClickAction.OpenMarkdown
                Dim f = TempDirectory.GetTempFile(FileExtensions.txt)
                f.WriteText(text.MarkDownTransform())
                f.Start()
            Case CellDoubleClickAction.OpenHtml
                Dim f = TempDirectory.GetTempFile(FileExtensions.html)
                f.WriteText(text)
                f.OpenWithTextEditor()
        End Select

    End Sub

#End Region

#Region "Menú contextual"

    ''' <summary>
    ''' After the base items, this runs only if the column's view model supplies popup items. With
    ''' AllowChanges, the grid's own hide/show commands are replaced by those items plus a separator
    ''' at the top. Selection filters are added whether or not changes are allowed.
    ''' </summary>
    Protected Overrides Sub AddSingleColumnCommands(e As GridMenuEventArgs, col As ColumnBase)

        MyBase.AddSingleColumnCommands(e, col)

        Dim c = col.ColumnViewModel
        Dim items = c?.GetOrCreatePopupItems(col)

        If c IsNot Nothing AndAlso items?.Count > 0 Then

            Dim menu = e.MenuInfo.Menu

            If AllowChanges Then

                'Vamos a poner NUESTRO menú de gestión de columnas.
                Dim hide = menu.Items.FirstOrDefault(
                        Function(item)
                            Return TypeOf item Is BarItem AndAlso CType(item, BarItem).Command Is HideColumnCommand
                        End Function)
                Dim show = menu.Items.FirstOrDefault(
                        Function(item)
                            Return TypeOf item Is BarItem AndAlso CType(item, BarItem).Command Is ShowColumnCommand
                        End Function)

                If hide IsNot Nothing Then
                    menu.Items.Remove(hide)
                End If

                If show IsNot Nothing Then
                    menu.Items.Remove(show)
                End If

                Const defaultCol = 0
                Dim idx = defaultCol

                ' Only selected columns bound to query view models count; two or more trigger the
                ' multi-column entries.
                Dim columns = GetSelectedColumns(e.MenuInfo).Where(Function(cl) TypeOf cl.DataContext Is QueryColumnViewModel).ToList()

                'Insertamos los botones típicos de visibilidad para que puedan estar ordenados y haya un separador
                For Each it In items
                    ' Items keep their own order, starting at the top of the menu.
                    menu.Items.Insert(idx, it)
                    idx += 1
                Next

                'Y a continuación, un separador
                menu.Items.Insert(idx, New BarItemSeparator)

                If columns.Count > 1 Then
                    ' The multi-column entries go right after the column chooser; if it is absent,
                    ' IndexOf gives -1 and they start at the top.
                    Dim before = menu.Items.FirstOrDefault(Function(it As BarItem) it.Command Is ColumnChooserCommand)
                    Dim pos = menu.Items.IndexOf(before)
                    menu.Items.Insert(pos + 1, NewFormatMultipleColumnsBarItem(columns))
                    ' CanExecute is asked of the clicked column's commands only, not of each
                    ' selected column.
                    If c.ActivarColumnaCommand.CanExecute(Nothing) Then
                        menu.Items.Insert(pos + 2, NewEnableMultipleColumnsBarItem(columns))
                    End If
                    If c.DesactivarColumnaCommand.CanExecute(Nothing) Then
                        ' Enable and Disable are both inserted at pos+2. With both present, the
                        ' later inserts leave the order Format, Disable, Hide, Delete, Enable.
                        menu.Items.Insert(pos + 2, NewDisableMultipleColumnsBarItem(columns))
                    End If
                    ' An existing hide-multiple item is reused by moving it; otherwise a new one
                    ' is created for these columns.
                    Dim begin = menu.Items.FirstOrDefault(Function(it As BarItem) it.Name Is HideMultipleColumnsItemName)
                    If begin IsNot Nothing Then
                        menu.Items.Remove(begin)
                    Else
                        begin = NewHideMultipleColumnsBarItem(columns)
                    End If
                    menu.Items.Insert(pos + 3, begin)
                    menu.Items.Insert(pos + 4, NewDeleteMultipleColumnsBarItem(columns))
                End If

            End If

            'La selección
            AddSelectionCommands(col, e)

        End If

    End Sub

    ''' <summary>
    ''' The query columns are filtered before the base builds its items. The new entries are placed
    ''' around the hide-multiple item: Delete after it, then Enable/Disable and Format inserted at
    ''' its index. The final order is Format, Enable or Disable, Hide, Delete.
    ''' </summary>
    Protected Overrides Sub AddMultipleColumnsCommands(columns As List(Of ColumnBase), menu As DataControlPopupMenu)

        Dim cols = columns.Where(Function(c) TypeOf c.DataContext Is QueryColumnViewModel).Select(Function(c) c).ToList()

        MyBase.AddMultipleColumnsCommands(columns, menu)

        If AllowChanges Then

            Dim begin = menu.Items.FindIndex(Function(it As BarItem) it.Name Is HideMultipleColumnsItemName)

            Dim bbtn As BarButtonItem
            bbtn = NewDeleteMultipleColumnsBarItem(cols)
            menu.Items.Insert(begin + 1, bbtn)

            ' Disable is offered only when every column is enabled. For example, with three
            ' columns and one disabled, Enable is offered and applies to all three.
            If Not cols.Any(Function(col) Not col.ColumnViewModel().IsEnabled) Then
                bbtn = NewDisableMultipleColumnsBarItem(cols)
            Else
                bbtn = NewEnableMultipleColumnsBarItem(cols)
            End If

            menu.Items.Insert(begin, bbtn)
            bbtn = NewFormatMultipleColumnsBarItem(cols)
            menu.Items.Insert(begin, bbtn)

        End If

    End Sub

    ''' <summary>
    ''' The label shows the column count at creation time; the command captures the same sequence
    ''' and deletes those columns when clicked.
    ''' </summary>
    Protected Function NewDeleteMultipleColumnsBarItem(sydadexGridColumns As IEnumerable(Of ColumnBase)) As BarItem

        Dim bbtn As New BarButtonItem
        bbtn.Content = String.Format(Language.Literals.DeleteParenthesesParameterColumns, sydadexGridColumns.Count)
        bbtn.Command = New Comando(Sub() DeleteMultipleColumns(sydadexGridColumns))
        bbtn.Glyph = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")
        Return bbtn

    End Function

    Private Sub DeleteMultipleColumns(sydadexGridColumns As IEnumerable(Of ColumnBase))

        ' Lazy projection; the aliases are read when JoinComma builds the confirmation text.
        Dim lst = sydadexGridColumns.Select(Function(col) col.ColumnViewModel().Alias)
        If UserInteraction.PreguntaCancelable(String.Format(Language.Literals.AskDeleteParameterBetweenQuotes, lst.JoinComma())) = QuestionResult.Yes Then
            ' Only a Yes answer deletes; each column runs its own delete command in sequence.
            sydadexGridColumns.ForEach(Sub(c) c.ColumnViewModel().EliminarColumnaCommand.Execute())
        End If

    End Sub

    ''' <summary>
    ''' Sets IsEnabled to False on every captured column when clicked, with no confirmation.
    ''' </summary>
    Protected Function NewDisableMultipleColumnsBarItem(sydadexGridColumns As IEnumerable(Of ColumnBase)) As BarItem

        Dim bbtn As New BarButtonItem
        bbtn.Content = String.Format(Language.Literals.DisableParenthesesParameterColumns, sydadexGridColumns.Count)
        bbtn.Command = New Comando(Sub() sydadexGridColumns.ForEach(Sub(c) c.ColumnViewModel().IsEnabled = False))
        Return bbtn

    End Function

    ''' <summary>
    ''' Same as the disable item but sets IsEnabled to True.
    ''' </summary>
    Protected Function NewEnableMultipleColumnsBarItem(sydadexGridColumns As IEnumerable(Of ColumnBase)) As BarItem

        Dim bbtn As New BarButtonItem
        bbtn.Content = String.Format(Language.Literals.EnableParenthesesParameterColumns, sydadexGridColumns.Count)
        bbtn.Command = New Comando(Sub() sydadexGridColumns.ForEach(Sub(c) c.ColumnViewModel().IsEnabled = True))
        Return bbtn

    End Function

    ''' <summary>
    ''' Clicking opens a format picker seeded with a plain-text format. Only a positive result from
    ''' MostrarVentana assigns the chosen Format to every captured column.
    ''' </summary>
    Protected Function NewFormatMultipleColumnsBarItem(sydadexGridColumns As IEnumerable(Of ColumnBase)) As BarItem

        Dim bbtn As New BarButtonItem
        bbtn.Content = String.Format(Language.Literals.FormatParenthesesParameterColumns, sydadexGridColumns.Count)
        bbtn.Command = New Comando(
            Sub()
                Dim fs = New PanelSeleccionFormato(New BasicFormat With {.FormatType = BasicFormatTypes.TextWithoutFormat})
                If VentanaBase.MostrarVentana(fs) Then
                    For Each col In sydadexGridColumns
                        col.ColumnViewModel().Format = fs.Format
                    Next
                End If
            End Sub)
        Return bbtn

    End Function

    ''' <summary>
    ''' Añade al menú las operaciones relativas a la columna seleccionada.
    ''' </summary>
    Private Sub AddSelectionCommands(c As ColumnBase, e As GridMenuEventArgs)

        ' Only for cell menus. The clicked value is read through the column's AliasInterno.
        ' Disabled columns and non-query columns get no filter items. EsIndicador decides between
        ' dimension and measure handling.
        If e.MenuType = GridMenuType.RowCell Then
            Dim menu = e.MenuInfo.Menu
            Dim col = c.ColumnViewModel()?.Column
            If col IsNot Nothing AndAlso col.IsEnabled Then
                Dim value = DataControl.GetCellValue(e.MenuInfo.RowHandle, col.AliasInterno)
                If Not col.EsIndicador Then
                    AddSelectionCommandsForDimensionColumn(col, value, menu)
                Else
                    AddSelectionCommandsForMeasureColumn(col, value, menu)
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Every item is inserted at index 0, so they end up in reverse order of insertion: grid
    ''' Select, query Select, grid Exclude, query Exclude, separator, then the existing items.
    ''' Columns of final calculation get only the two grid items. The query items change the query's
    ''' predicates directly with Equals or NOEquals.
    ''' </summary>
    Protected Overridable Sub AddSelectionCommandsForDimensionColumn(c As QueryColumn, value As Object, menu As DataControlPopupMenu)

        'Salvo en columnas Calculo final, excluir una sola fila tiene 
        'escaso sentido, e incluirla funciona y anula cualquier otra
        'seleccionada de la columna, lo que genera bastante confusión.
        menu.Items.Insert(0, New BarItemSeparator)
        Dim txt = ExtensionesDeGridColumn.FormatValue(menu.MenuInfo.Column, value)
        Dim b = New BarButtonItem With {.Content = String.Format(Language.Literals.ExcludeParameterInThisQuery, txt)}
        b.Command = New Comando(Sub() c.Query.Predicates.FilterColumn(c, value, OperatorType.NOEquals))

        'La selección: =columna
        Dim bs = New BarButtonItem With {.Content = String.Format(Language.Literals.SelectParameterInThisQuery, txt)}
        bs.Command = New Comando(Sub() c.Query.Predicates.FilterColumn(c, value, OperatorType.Equals))

        Dim bf = FilterInGridBarItem(Language.Literals._Select, menu.MenuInfo.Column, value, OperatorType.Equals, menu.MenuInfo)
        Dim bx = FilterInGridBarItem(Language.Literals.Exclude, menu.MenuInfo.Column, value, OperatorType.NOEquals, menu.MenuInfo)

        If Not c.EsCalculoFinal Then
            menu.Items.Insert(0, b)
        End If
        menu.Items.Insert(0, bx)
        If Not c.EsCalculoFinal Then
            menu.Items.Insert(0, bs)
        End If
        menu.Items.Insert(0, bf)

    End Sub

    ''' <summary>
    ''' Built bottom-up by inserting at 0, so the final top order is Select, &gt;=, &lt;=, Exclude,
    ''' each grid filter above its query counterpart, then a separator. Range items are skipped for
    ''' DBNull. The query items go through CreateFinalFilter rather than the predicates.
    ''' </summary>
    Protected Overridable Sub AddSelectionCommandsForMeasureColumn(c As QueryColumn, value As Object, menu As DataControlPopupMenu)

        Dim txt = ExtensionesDeGridColumn.FormatValue(menu.MenuInfo.Column, value)
        Dim b = New BarButtonItem With {.Content = String.Format(Language.Literals.ExcludeParameterInThisQuery, txt)}
        b.Command = New Comando(Sub() CreateFinalFilter(c, value, OperatorType.NOEquals))
        menu.Items.Insert(0, New BarItemSeparator)
        menu.Items.Insert(0, b)
        menu.Items.Insert(0, FilterInGridBarItem(Language.Literals.Exclude, menu.MenuInfo.Column, value, OperatorType.NOEquals, menu.MenuInfo))
        If value IsNot DBNull.Value Then
            b = New BarButtonItem With {.Content = String.Format(Language.Literals.SelectLessThanOrEqualToParameterInThisQuery, txt)}
            b.Command = New Comando(Sub() CreateFinalFilter(c, value, OperatorType.LessThanOrEqual))
            menu.Items.Insert(0, b)
            menu.Items.Insert(0, FilterInGridBarItem(Language.Literals.SelectLessThanOrEqualTo, menu.MenuInfo.Column, value, OperatorType.LessThanOrEqual, menu.MenuInfo))
            b = New BarButtonItem With {.Content = String.Format(Language.Literals.SelectGratherThanOrEqualToParameterInThisQuery, txt)}
            b.Command = New Comando(Sub() CreateFinalFilter(c, value, OperatorType.GreaterThanOrEqual))
            menu.Items.Insert(0, b)
            menu.Items.Insert(0, FilterInGridBarItem(Language.Literals.SelectGreaterThanOrEqualTo, menu.MenuInfo.Column, value, OperatorType.GreaterThanOrEqual, menu.MenuInfo))
        End If
        b = New BarButtonItem With {.Content = String.Format(Language.Literals.SelectParameterInThisQuery, txt)}
        b.Command = New Comando(Sub() CreateFinalFilter(c, value, OperatorType.Equals))
        menu.Items.Insert(0, b)

        menu.Items.Insert(0, FilterInGridBarItem(Language.Literals._Select, menu.MenuInfo.Column, value, OperatorType.Equals, menu.MenuInfo))

    End Sub

    ''' <summary>
    ''' A DBNull value turns Equals into IsNull and NOEquals into IsNOTNull, since equality with
    ''' NULL is not usable in SQL. The operator's pattern is then filled with the bracketed internal
    ''' alias and the value in SQL text, and the result is opened in the final filter panel for the
    ''' query.
    ''' </summary>
    Private Sub CreateFinalFilter(col As QueryColumn, value As Object, op As OperatorType)

        Dim q = col.Query
        If value Is DBNull.Value Then
            If op = OperatorType.Equals Then
                op = OperatorType.IsNull
            End If
            If op = OperatorType.NOEquals Then
                op = OperatorType.IsNOTNull
            End If
        End If
        PanelFinalFilter.Show(q, String.Format(op.Pattern(), col.AliasInterno.EncorchetaSiToca(), ExtensionesGenerales.ObjectToSqlFormat(value)))

    End Sub

    ''' <summary>
    ''' Adds a check item just before the "ItemSum" entry. Its checked state is taken from the
    ''' command's first function: true only when the grid has a default total summary for this
    ''' column and it is visible. Executing the item toggles that summary.
    ''' </summary>
    Public Overrides Sub OnTotalSummaryMenu(menu As GridMenuInfo)

        MyBase.OnTotalSummaryMenu(menu)

        Dim it = menu.Menu.ItemLinks.FirstOrDefault(Function(item As BarItemLink) item.BarItemName = "ItemSum")
        Dim col = menu.Column
        Dim c = col?.ColumnViewModel()
        If c IsNot Nothing Then
            Dim chk = New BarCheckItem With {
                .Content = Language.Literals.DefaultCalculation,
                .Command = New Comando(
                    Function()
                        ' DataControl is cast to GridControl each time the state is evaluated.
                        Dim summary = ExtensionesDeObject_Sql.Cast(Of GridControl)(DataControl).GetDefaultTotalSummary(c)
                        Return summary IsNot Nothing AndAlso summary.Visible
                    End Function,
                    Sub() ChangeDefaultTotalSummaryVisibility(col),
                    Function() True)
            }
            chk.Glyph = Recursos.BitmapImage("/Resources/img/16x16/function.png")
            DXFunctions.BindIsCheckedFromCommand(chk, chk.Command)
            menu.Menu.Items.Insert(menu.Menu.ItemLinks.IndexOf(it), chk)
        End If

    End Sub

    ''' <summary>
    ''' If no default summary exists, one is added; otherwise its visibility is flipped.
    ''' BeginUpdate/EndUpdate group the change into one update of the totals.
    ''' </summary>
    Private Sub ChangeDefaultTotalSummaryVisibility(col As ColumnBase)

        Dim c = col.ColumnViewModel()
        Dim Grid = ExtensionesDeObject_Sql.Cast(Of GridControl)(DataControl)
        Dim summary = Grid.GetDefaultTotalSummary(c)
        Grid.TotalSummary.BeginUpdate()
        If summary Is Nothing Then
            Grid.AddDefaultTotalSummaryIfNotExists(c)
        Else
            summary.Visible = Not summary.Visible
        End If
        Grid.TotalSummary.EndUpdate()

    End Sub

#End Region

#Region "Copiar las celdas seleccionadas"

    ''' <summary>
    ''' Copies the selected rows limited to the selected columns in the requested copy type. Columns
    ''' without a query view model map to Nothing in the column list passed to SetTable.
    ''' </summary>
    Protected Overrides Function CreateDataObjectToCopy(copyType As CopyTypes) As DataObject

        Dim cols = GetSelectedColumns()
        Dim rows = DataControl.GetSelectedRows()
        Dim d As New DataObject
        d.SetTable(cols.Select(Function(col) col.ColumnViewModel()?.Column), rows, copyType)
        Return d

    End Function

#End Region

#Region "Selección de columnas"

    ''' <summary>
    ''' Always returns Nothing, so callers receive no drop target.
    ''' </summary>
    Public Function CreateEmptyDropTarget() As IDropTarget
        Return Nothing
    End Function

#End Region

End Class
End Namespace
