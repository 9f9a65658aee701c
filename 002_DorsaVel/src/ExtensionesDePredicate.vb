Imports System.Windows
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DorsaVel.Reports

''' <summary>
''' Extension methods that build the filter context menus, handle drops onto a group of filters, and
''' change which sheets and panels a filter applies to. Each menu entry is a Comando built from a
''' label, an optional condition and an action. CreateBarItems or CrearBarItem turn these entries
''' into bar items, and CrearPopUpMenu wraps those items into a menu. The CreatePopupMenu overloads
''' branch on whether the predicate is a MultiPredicate or a single Predicate, and on whether a
''' sheet or a panel is the context. The applies-to commands read SheetFilterMode or PanelFilterMode
''' and write SheetsFiltered or PanelsFiltered through SetGlobal, FilterInSingleSheet, ExcludeSheet,
''' ChangeIsApplicableForSheet and ChangeIsApplicableForPanel. The lambdas capture the predicate,
''' sheet or panel, so state is read when an entry is evaluated or clicked, not when the menu is
''' built.
''' </summary>
Public Module ExtensionesDePredicate


    ''' <summary>
    ''' Adds one dropped object to multipred, and the order of the branches matters. A business item
    ''' that EsFiltro becomes a predicate directly, while any other business item goes through the
    ''' new-filter panel with a default expression. A PredicateBase that shares the list with dropTo
    ''' is only reordered. Any other predicate is deleted and then re-added here. An object of any
    ''' other type, or Nothing, matches no branch, so p stays Nothing and nothing changes.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Sub DropItem(multipred As MultiPredicate, item As Object, dropTo As PredicateBase, sheetToApply As ISheet)
        ' p stays Nothing when nothing should be added, as in the reorder case, so
        ' AddSheetPredicate is skipped.
        Dim p As PredicateBase = Nothing
        If TypeOf item Is ObjetoFiltrado Then
            p = Predicate.CreatePredicate(DirectCast(item, ObjetoFiltrado))
        ElseIf TypeOf item Is ICommonBusinessItem AndAlso DirectCast(item, ICommonBusinessItem).EsFiltro() Then
            p = Predicate.CreatePredicate(DirectCast(item, ICommonBusinessItem))
        ElseIf TypeOf item Is ICommonBusinessItem Then
            Dim pred As Predicate = Predicate.CreatePredicate(item)
            ' Links the new predicate to the target group before its default expression is added
            ' and the panel opens.
            pred.ParentExpression = multipred
            pred.AddDefaultExpression()
            ' The result of the panel is what gets added; when it returns Nothing, the check at
            ' the end skips the add.
            p = PanelPropiedadesFiltro.AbrirNuevoFiltro(pred, Nothing)
        ElseIf TypeOf item Is PredicateBase AndAlso dropTo IsNot Nothing AndAlso
            multipred.Predicados.Contains(dropTo) AndAlso multipred.Predicados.Contains(item) Then
            ' The dragged predicate takes the index dropTo holds before the move; both indexes are
            ' read before Move runs.
            multipred.Predicados.Move(multipred.Predicados.IndexOf(item), multipred.Predicados.IndexOf(dropTo))
        ElseIf TypeOf item Is PredicateBase Then
            ' The same object is deleted and then re-added below, limited to sheetToApply when one
            ' is given.
            DirectCast(item, PredicateBase).Delete()
            p = item
        End If
        ' Nothing is added for a reorder or for an unrecognised dragged object.
        If p IsNot Nothing Then _
            AddSheetPredicate(multipred, p, sheetToApply)
    End Sub


    <Runtime.CompilerServices.Extension>
    Sub DropItem(multipred As MultiPredicate, dropTo As PredicateBase, e As DragEventArgs, sheetToApply As ISheet)
        ' Multi-drag drops each value in turn. A single drag uses the shared DraggingObject, not
        ' the event data.
        If AllowDrop(multipred, e) Then
            If e.IsMultiDrag() Then
                For Each item In e.MultiDragValues()
                    DropItem(multipred, item, dropTo, sheetToApply)
                Next
            Else
                ' Whatever DraggingObject holds is sorted out by the single-item overload, which
                ' ignores types it does not handle.
                DropItem(multipred, DragDropHelper.DraggingObject, dropTo, sheetToApply)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only multi-drags are screened here; a single drag is always accepted and left for DropItem
    ''' to sort out.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension>
    Function AllowDrop(multipred As MultiPredicate, e As DragEventArgs) As Boolean
        If e.IsMultiDrag() Then
            ' The Count check is needed because All returns True on an empty sequence. One dragged
            ' predicate in a multi-drag rejects the whole drop.
            Return e.MultiDragValues(Of Object)().Count > 0 AndAlso
                e.MultiDragValues(Of Object)().All(Function(item) TypeOf item Is ICommonBusinessItem OrElse TypeOf item Is ObjetoFiltrado)
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Picks the group or single-filter menu for a sheet context; any other PredicateBase subtype
    ''' gets Nothing, so callers must allow for a missing menu.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function CreatePopupMenu(pred As PredicateBase, isReadOnly As Boolean, sheet As ISheet, view As DependencyObject) As DevExpress.Xpf.Bars.PopupMenu
        If TypeOf pred Is MultiPredicate Then
            Return CreatePopupMenu(DirectCast(pred, MultiPredicate), isReadOnly, sheet)
        ElseIf TypeOf pred Is Predicate Then
            Return CreatePopupMenu(DirectCast(pred, Predicate), isReadOnly, sheet, view)
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Same dispatch as the sheet overload, for a panel context; any other subtype again yields
    ''' Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function CreatePopupMenu(pred As PredicateBase, isReadOnly As Boolean, panel As IPanel, view As DependencyObject) As DevExpress.Xpf.Bars.PopupMenu
        If TypeOf pred Is MultiPredicate Then
            Return CreatePopupMenu(DirectCast(pred, MultiPredicate), isReadOnly, panel)
        ElseIf TypeOf pred Is Predicate Then
            Return CreatePopupMenu(DirectCast(pred, Predicate), isReadOnly, panel, view)
        Else
            Return Nothing
        End If
    End Function

    <Runtime.CompilerServices.Extension>
    Function CreatePopupMenu(pred As Predicate, isReadOnly As Boolean, sheet As ISheet, view As DependencyObject) As DevExpress.Xpf.Bars.PopupMenu
        ' The applies-to entries need both an editable filter and a known sheet; without a sheet,
        ' only the common entries are shown.
        Dim items As IEnumerable(Of DevExpress.Xpf.Bars.BarItem) = {}
        If Not isReadOnly AndAlso sheet IsNot Nothing Then
            items = CreateBarItems(NewAppliesToCommands(pred, sheet))
            items = items.Concat({New DevExpress.Xpf.Bars.BarItemSeparator})
        End If
        ' sheet?.Report passes Nothing when no sheet is known, and the common entries are still
        ' built.
        items = items.Concat(CommonBarItems(pred, isReadOnly, sheet?.Report, view))
        Return CrearPopUpMenu(items)
    End Function

    ''' <summary>
    ''' Same layout as the sheet overload, with panel-based applies-to entries and the report
    ''' reached through panel?.Sheet?.Report.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function CreatePopupMenu(pred As Predicate, isReadOnly As Boolean, panel As IPanel, view As DependencyObject) As DevExpress.Xpf.Bars.PopupMenu
        Dim items As IEnumerable(Of DevExpress.Xpf.Bars.BarItem) = {}
        If Not isReadOnly AndAlso panel IsNot Nothing Then
            items = CreateBarItems(NewAppliesToCommands(pred, panel))
            items = items.Concat({New DevExpress.Xpf.Bars.BarItemSeparator})
        End If

        items = items.Concat(CommonBarItems(pred, isReadOnly, panel?.Sheet?.Report, view))
        Return CrearPopUpMenu(items)
    End Function

    ''' <summary>
    ''' The fixed order is Properties, Locate in catalog (editable only), Enable, Disable, Invert
    ''' and Delete (editable only), followed by the optional value list.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function CommonBarItems(pred As Predicate, isReadOnly As Boolean, report As IReport, view As DependencyObject) As IEnumerable(Of DevExpress.Xpf.Bars.BarItem)
        Dim items As IEnumerable(Of DevExpress.Xpf.Bars.BarItem) = {
            CrearBarItem(NewPropertiesCommand(pred, report))
        }

        If Not isReadOnly Then
            items = items.Concat({CrearBarItem(NewLocaliceBussinesItemOnCatalog(pred, view))})
        End If

        items = items.Concat({
            CrearBarItem(NewEnableCommand(pred), True),
            CrearBarItem(NewDisableCommand(pred), True),
            CrearBarItem(NewToggleInvertCommand(pred))
            })
        If Not isReadOnly Then
            items = items.Concat({CrearBarItem(NewDeleteCommand(pred))})
        End If
        ' The value list is offered only for user filters using Equals or NoEquals.
        If Not pred.EsPredicadoPredefinido AndAlso Not pred.EsPredicadoDeIndicador AndAlso
            {OperatorType.Equals, OperatorType.NoEquals}.Contains(pred.Operator) Then

            ' When the business item has no list of values, this is empty; 0 is within the limit,
            ' so the Select all entry is still added.
            Dim values As List(Of Comando) = NewValueListCommands(pred).ToList()
            ' Above 25 values the whole block is left out, including Select all. The list is
            ' materialized once so counting does not read the values twice.
            If values.Count <= 25 Then
                items = items.Concat(CreateBarItems({Nothing, AddExpressionCommand(pred, SelectAll.Value)}))
                items = items.Concat(CreateBarItems(values))
            End If
        End If
        Return items
    End Function

    <Runtime.CompilerServices.Extension()>
    Function CreatePopupMenu(multipred As MultiPredicate, IsReadonly As Boolean, sheet As ISheet) As DevExpress.Xpf.Bars.PopupMenu
        Return CrearPopUpMenu(PopupMenuItems(multipred, False, IsReadonly, sheet))
    End Function


    <Runtime.CompilerServices.Extension()>
    Function CreatePopupMenu(multipred As MultiPredicate, IsReadonly As Boolean, panel As IPanel) As DevExpress.Xpf.Bars.PopupMenu
        Return CrearPopUpMenu(PopupMenuItems(multipred, False, IsReadonly, panel))
    End Function

    ''' <summary>
    ''' Same builder with isFirstLevel True, so only New, Manage, This sheet's filters (when a sheet
    ''' is given) and Clear appear.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function CreateFirstLevelPopupMenu(multipred As MultiPredicate, IsReadonly As Boolean, currentSheet As ISheet) As DevExpress.Xpf.Bars.PopupMenu
        Return CrearPopUpMenu(PopupMenuItems(multipred, True, IsReadonly, currentSheet))
    End Function

  
    ''' <summary>
    ''' Opens the modify-filter panel for pred, passing the report, which may be Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function NewPropertiesCommand(pred As PredicateBase, report As IReport) As Comando
        Return New Comando(Literals.Properties, Sub() PanelPropiedadesFiltro.AbrirModificarFiltro(pred, report))
    End Function

    <Runtime.CompilerServices.Extension()>
    Function NewLocaliceBussinesItemOnCatalog(pred As Predicate, view As DependencyObject) As Comando
        ' The condition after the action holds only when a view is given and the predicate has a
        ' business item.
        Return New Comando(ValmeZo.Language.Literals.LocateInCatalog, Sub() pred.LocalizeBusinessItemOnCatalog(view), Function() view IsNot Nothing AndAlso pred.BusinessItem IsNot Nothing)
    End Function

    ''' <summary>
    ''' Three mode entries, each checked when PanelFilterMode matches it and setting that mode on
    ''' click. A FilterOn submenu with one entry per panel follows when the sheet has panels.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function NewAppliesToCommands(pred As PredicateBase, panel As IPanel) As IEnumerable(Of Comando)
        Dim commands As IEnumerable(Of Comando) =
            {
            New Comando(ValmeZo.Language.Literals.FilterOnAllPanels, Function() pred.PanelFilterMode = PanelFilterMode.AllPanels,
                        Sub() pred.PanelFilterMode = PanelFilterMode.AllPanels),
            New Comando(ValmeZo.Language.Literals.FilterOnTheFollowingPanels, Function() pred.PanelFilterMode = PanelFilterMode.NextPanels,
            Sub() pred.PanelFilterMode = PanelFilterMode.NextPanels),
            New Comando(ValmeZo.Language.Literals.FilterOnlyInThisPanel, Function() pred.PanelFilterMode = PanelFilterMode.OwnerPanel,
            Sub() pred.PanelFilterMode = PanelFilterMode.OwnerPanel)
            }

        ' If panel.Sheet is Nothing, the nullable result is Nothing, Not Nothing stays Nothing,
        ' and If treats that as False, so the submenu is skipped. The panel itself must not be
        ' Nothing.
        If Not panel.Sheet?.Panels.IsNullOrEmpty Then
            Dim c = New Comando(ValmeZo.Language.Literals.FilterOn, NewPanelsAppliesToCommands(pred, panel))
            If pred.PanelFilterMode = PanelFilterMode.SpecificPanels Then
                ' SpecificPanels has no entry of its own, so a grayscale check on FilterOn marks
                ' that mode.
                c.Icono = Recursos.BitmapImage("/Resources/img/16x16/check_grayscale.png")
            End If
            commands = commands.Concat({c})
        End If

        Return commands
    End Function

    ''' <summary>
    ''' One entry per filter in the group; an entry is checked when the filter affects the sheet,
    ''' and clicking it toggles the filter for that sheet.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function NewCurrentSheetPredicatesCommand(multipred As MultiPredicate, sheet As ISheet) As Comando
        Dim children As New List(Of Comando)
        For Each pred In multipred.Predicados
            ' Each lambda captures its own predicate for its entry.
            Dim p = pred
            children.Add(New Comando(p.ToReadableString, Function() sheet.IsAffectedBy(p), Sub() p.ChangeIsApplicableForSheet(sheet)))
        Next

        Return New Comando(Language.Literals.FiltersOfThisSheet, children)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function NewFilterAllSheetsCommand(pred As PredicateBase)
        ' Checked while the mode is Global; clicking clears the sheet list through SetGlobal.
        Return New Comando(ValmeZo.Language.Literals.FilterOnAllSheets, Function() pred.SheetFilterMode = SheetFilterMode.Global, Sub() pred.SetGlobal)
    End Function


    <Runtime.CompilerServices.Extension>
    Function NewSheetsAppliesToCommands(pred As PredicateBase, sheets As IEnumerable(Of ISheet)) As IEnumerable(Of Comando)
        ' The Select is deferred, so each enumeration builds new Comando objects, and a sheet's
        ' entry is checked when the sheet is affected by pred.
        Return sheets.Select(Function(sheet) New Comando(sheet.Name, Function() sheet.IsAffectedBy(pred), Sub() pred.ChangeIsApplicableForSheet(sheet)))
    End Function

    <Runtime.CompilerServices.Extension>
    Function NewPanelsAppliesToCommands(pred As PredicateBase, originPanel As IPanel) As IEnumerable(Of Comando)
        ' One entry per panel of the origin's sheet, labelled with NameNotNull; clicking toggles
        ' through ChangeIsApplicableForPanel with the origin as context.
        Return originPanel.Sheet.Panels.Select(Function(panel) New Comando(panel.NameNotNull(), Function() panel.IsAffectedByPanelPredicate(originPanel, pred), Sub() pred.ChangeIsApplicableForPanel(originPanel, panel)))
    End Function

    <Runtime.CompilerServices.Extension>
    Function NewEnableCommand(pred As PredicateBase) As Comando
        ' The condition after the action is true only while the filter is disabled; Disable below
        ' pairs with the opposite state.
        Return New Comando(ValmeZo.Language.Literals.EnableFilter, Sub() pred.IsEnabled = True, Function() Not pred.IsEnabled)
    End Function

    <Runtime.CompilerServices.Extension>
    Function NewDisableCommand(pred As PredicateBase) As Comando
        Return New Comando(ValmeZo.Language.Literals.DisableFilter, Sub() pred.IsEnabled = False, Function() pred.IsEnabled)
    End Function

    <Runtime.CompilerServices.Extension>
    Function NewToggleInvertCommand(pred As PredicateBase) As Comando
        ' Reads IsInverted at click time, so each click flips the current value.
        Return New Comando(ValmeZo.Language.Literals.InvertFilter, Sub() pred.IsInverted = Not pred.IsInverted)
    End Function

    <Runtime.CompilerServices.Extension()>
    Function NewDeleteCommand(pred As PredicateBase) As Comando
        Return New Comando(ValmeZo.Language.Literals.Delete, Sub() pred.Delete()) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")}
    End Function

    <Runtime.CompilerServices.Extension>
    Function NewPredicateCommand(multipred As MultiPredicate, sheet As ISheet) As Comando
        ' sheet may be Nothing, which the panel menus pass.
        Return New Comando(ValmeZo.Language.Literals.NewFilter, Sub() NewPredicate(multipred, sheet))
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Private Sub NewPredicate(multipred As MultiPredicate, sheet As ISheet)
        ' Nothing is added when the dialog returns no predicate.
        Dim pred = PanelNewPredicate.NewPredicate(multipred.Catalog, sheet)
        If pred IsNot Nothing Then _
            multipred.Predicados.AddPredicate(pred)
    End Sub

    <System.Runtime.CompilerServices.Extension>
    Function NewManagePredicatesCommand(multipred As MultiPredicate, sheet As ISheet) As Comando
        ' Opens the management dialog for the whole group; sheet may be Nothing.
        Return New Comando(ValmeZo.Language.Literals.ManageFilters, Sub() PanelPredicatesManagement.ShowDialog(multipred, sheet))
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function NewClearPredicatesCommand(multipred As MultiPredicate) As Comando
        ' Removes every filter in the group in one step.
        Return New Comando(ValmeZo.Language.Literals.ClearFilters, Sub() multipred.Predicados.Clear())
    End Function

    ''' <summary>
    ''' Builds an Advanced filters submenu with one entry per operator. Each entry is tied to
    ''' pred.Operator by property name and its own value, and assigns that value on click.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Function NewChangeOperatorCommand(pred As Predicate) As Comando
        Dim children As New List(Of Comando)
        For Each op In PredicateOperators.Operators
            Dim operatorItem = op
            ' Nothing entries from the operator list are kept in place among the children.
            If op Is Nothing Then
                children.Add(Nothing)
            Else
                children.Add(New Comando(pred, NameOf(pred.Operator), operatorItem.Value, operatorItem.Display,
                                         Sub() pred.Operator = operatorItem.Value))
            End If
        Next

        Return New Comando(ValmeZo.Language.Literals.AdvancedFilters, children)
    End Function

    ''' <summary>
    ''' With a sheet, the filter is first limited to that sheet alone, which replaces any sheet list
    ''' it had. Without a sheet, its sheet settings are left as they are.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Private Sub AddSheetPredicate(multipredicate As MultiPredicate, pred As PredicateBase, sheet As ISheet)
        If sheet IsNot Nothing Then _
                FilterInSingleSheet(pred, sheet)

        multipredicate.Predicados.AddPredicate(pred)
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Private Function AddExpressionCommand(pred As Predicate, value As Object) As Comando
        ' The label is the value formatted by the business item; the entry is checked while the
        ' value is among the expression values, and clicks go through AddExpression.
        Return New Comando(pred.BusinessItem.FormatValue(value), Function() pred.Expresiones.Valores.Contains(value),
                Sub()
                    AddExpression(pred, value)
                End Sub)
    End Function

    ''' <summary>
    ''' Select all replaces every expression with the single SelectAll marker. For a list operator,
    ''' a value already present is removed, so clicking a checked entry unchecks it. Otherwise a new
    ''' expression is added.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Sub AddExpression(pred As Predicate, value As Object)
        If value Is SelectAll.Value Then
            pred.Expresiones.AsignarExpresiones({value})
        ElseIf pred.Operator.EsLista AndAlso pred.Expresiones.Valores.Contains(value) Then
            ' Object.Equals compares boxed values by value, and only the first matching expression
            ' is removed.
            pred.Expresiones.Remove(pred.Expresiones.First(Function(exp) Object.Equals(exp.Value, value)))
        Else
            pred.Expresiones.AddNewExpression(value)
        End If
    End Sub

    <Runtime.CompilerServices.Extension>
    Friend Sub SetGlobal(pred As PredicateBase)
        ' Global is expressed here by clearing the sheet list to Nothing, not by setting
        ' SheetFilterMode directly.
        pred.SheetsFiltered = Nothing
    End Sub

    <Runtime.CompilerServices.Extension>
    Friend Function SelectedSheets(pred As PredicateBase, report As IReport) As IEnumerable(Of ISheet)
        ' A deferred query over the report's sheets, keeping those the filter affects.
        Return report.Sheets.Where(Function(sheet) sheet.IsAffectedBy(pred))
    End Function

    <Runtime.CompilerServices.Extension>
    Friend Function SelectedPanels(pred As PredicateBase, sheet As ISheet) As IEnumerable(Of IPanel)
        Return sheet.Panels.Where(Function(panel) sheet.IsAffectedBy(pred))
    End Function

    <Runtime.CompilerServices.Extension>
    Friend Sub FilterInSingleSheet(pred As PredicateBase, sheet As ISheet)
        ' Replaces any list with this single sheet's Guid.
        pred.SheetsFiltered = {sheet.Guid}
    End Sub

    <Runtime.CompilerServices.Extension>
    Friend Sub ExcludeSheet(pred As PredicateBase, sheet As ISheet)
        ' The new list is the sheets currently affected, minus this one. For example, with sheets
        ' S1, S2 and S3 all affected, excluding S2 leaves S1 and S3.
        pred.SheetsFiltered = pred.SelectedSheets(sheet.Report).Where(Function(s) s IsNot sheet).Select(Function(s) s.Guid)
    End Sub

    <Runtime.CompilerServices.Extension>
    Friend Sub ChangeIsApplicableForSheet(pred As PredicateBase, sheet As ISheet)
        ' Acts as a toggle: an affected sheet is excluded, and an unaffected one is added.
        If sheet.IsAffectedBy(pred) Then
            pred.ExcludeSheet(sheet)
        Else
            ' Adding the last missing sheet makes the filter global instead of listing every
            ' sheet. For example, with 4 sheets and 3 selected, 3 = 4 - 1, so SetGlobal runs.
            If pred.SelectedSheets(sheet.Report).Count = sheet.Report.Sheets.Count - 1 Then
                pred.SetGlobal
            Else
                ' Otherwise the sheet's Guid is appended to the current list.
                pred.SheetsFiltered = pred.SheetsFiltered.Concat({sheet.Guid})
            End If
        End If
    End Sub

    ''' <summary>
    ''' Clicking the panel that holds the filter only shows a message and changes nothing. For any
    ''' other panel, the current mode is first turned into an explicit PanelExcluded list.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Friend Sub ChangeIsApplicableForPanel(pred As PredicateBase, originPanel As IPanel, panel As IPanel)
        ' The panels are compared by reference.
        If originPanel Is panel Then
            Box(Literals.FiltersWillAlwaysApplyToThePanelsWhereTheyAreIn)
        Else
            Dim sheet = originPanel.Sheet
            ' From Global, the list becomes every panel on the sheet except the clicked one. For
            ' example, with panels A, B, C and D and a click on C, the list is A, B and D.
            If pred.PanelFilterMode = PanelFilterMode.AllPanels Then
                Dim guids = sheet.Panels.Where(Function(p) p IsNot panel).Select(Function(p) p.Guid).ToList
                pred.PanelsFiltered = guids
                pred.PanelFilterMode = PanelFilterMode.SpecificPanels
            Else
                ' From GlobalBelow, the list starts as the panels after the origin by index, and
                ' then the clicked panel is toggled. For example, with panels A, B, C and D,
                ' origin B and a click on D, the start is C and D and the result is C.
                If pred.PanelFilterMode = PanelFilterMode.NextPanels Then
                    ' Positions come from the origin sheet's panel list, so the origin and every
                    ' panel before it are left out of the starting list.
                    Dim guids = sheet.Panels.Where(Function(p) sheet.Panels.IndexOf(p) > sheet.Panels.IndexOf(originPanel)).Select(Function(p) p.Guid).ToList
                    pred.PanelsFiltered = panel.SwitchIsContainedIn(guids)
                    pred.PanelFilterMode = PanelFilterMode.SpecificPanels
                ElseIf pred.PanelFilterMode = PanelFilterMode.OwnerPanel Then
                    ' From OwnerPanel, the list holds only the clicked panel.
                    pred.PanelsFiltered = {panel.Guid}
                    pred.PanelFilterMode = PanelFilterMode.SpecificPanels
                Else
                    ' Already in SpecificPanels, so only the clicked panel is toggled in the
                    ' existing list.
                    pred.PanelsFiltered = panel.SwitchIsContainedIn(pred.PanelsFiltered)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns a new list with the panel's Guid removed if present or appended if absent. For
    ''' example, [g1, g2] toggled with g2 gives [g1], and toggled with g3 gives [g1, g2, g3].
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Function SwitchIsContainedIn(panel As IPanel, panelsGuids As IEnumerable(Of String)) As IEnumerable(Of String)
        If panelsGuids.Contains(panel.Guid) Then
            ' Every copy of the Guid is dropped, and String.Equals compares ordinally.
            Return panelsGuids.Where(Function(s) Not String.Equals(s, panel.Guid)).ToList
        Else
            Return panelsGuids.Concat({panel.Guid}).ToList
        End If
    End Function

    ''' <summary>
    ''' A read-only menu is empty because the iterator ends before yielding anything.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Private Iterator Function PopupMenuItems(multipred As MultiPredicate, isFirstLevel As Boolean, IsReadonly As Boolean, sheet As ISheet) As IEnumerable(Of DevExpress.Xpf.Bars.BarItem)
        If IsReadonly Then
            Return
        End If
        ' The first-level menu leaves out the applies-to entries and the per-filter enable,
        ' disable, invert and delete; new, manage and clear are always present.
        If Not isFirstLevel Then
            ' Uses the sheet overload of NewAppliesToCommands on the group itself, so the whole
            ' group's sheet scope is edited.
            For Each comm In multipred.NewAppliesToCommands(sheet)
                Yield CrearBarItem(comm)
            Next

            Yield New DevExpress.Xpf.Bars.BarItemSeparator
        End If
        Yield CrearBarItem(multipred.NewPredicateCommand(sheet))
        Yield CrearBarItem(multipred.NewManagePredicatesCommand(sheet))
        ' The This sheet's filters submenu needs a sheet to test and toggle against.
        If sheet IsNot Nothing Then
            Yield CrearBarItem(multipred.NewCurrentSheetPredicatesCommand(sheet))
        End If
        If Not isFirstLevel Then
            Yield CrearBarItem(multipred.NewEnableCommand, True)
            Yield CrearBarItem(multipred.NewDisableCommand, True)
            Yield CrearBarItem(multipred.NewToggleInvertCommand)
            Yield CrearBarItem(multipred.NewDeleteCommand)
        End If
        Yield CrearBarItem(multipred.NewClearPredicatesCommand)
    End Function

    ''' <summary>
    ''' Unlike the sheet variant, the applies-to entries depend on whether a panel is given rather
    ''' than on isFirstLevel. New and Manage get no sheet, and there is no current-sheet entry.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Private Iterator Function PopupMenuItems(multipred As MultiPredicate, isFirstLevel As Boolean, IsReadonly As Boolean, panel As IPanel) As IEnumerable(Of DevExpress.Xpf.Bars.BarItem)
        If IsReadonly Then
            Return
        End If
        If panel IsNot Nothing Then
            For Each comm In multipred.NewAppliesToCommands(panel)
                Yield CrearBarItem(comm)
            Next

            Yield New DevExpress.Xpf.Bars.BarItemSeparator
        End If
        Yield CrearBarItem(multipred.NewPredicateCommand(Nothing))
        Yield CrearBarItem(multipred.NewManagePredicatesCommand(Nothing))

        If Not isFirstLevel Then
            Yield CrearBarItem(multipred.NewEnableCommand, True)
            Yield CrearBarItem(multipred.NewDisableCommand, True)
            Yield CrearBarItem(multipred.NewToggleInvertCommand)
            Yield CrearBarItem(multipred.NewDeleteCommand)
        End If
        Yield CrearBarItem(multipred.NewClearPredicatesCommand)
    End Function

    <Runtime.CompilerServices.Extension>
    Iterator Function NewAppliesToCommands(pred As PredicateBase, sheet As ISheet) As IEnumerable(Of Comando)
        ' The all-sheets entry always comes first; without a sheet it is the only entry.
        Yield pred.NewFilterAllSheetsCommand
        If sheet Is Nothing Then Return
        ' Checked only when the filter lists exactly this one sheet.
        Yield New Comando(ValmeZo.Language.Literals.FilterOnlyOnThisSheet, Function() pred.SheetFilterMode = SheetFilterMode.NotGlobal AndAlso
                                                      pred.SheetsFiltered.Contains(sheet.Guid) AndAlso pred.SheetsFiltered.Count = 1,
                                                         Sub() pred.FilterInSingleSheet(sheet))
        ' A report that is Nothing, or an empty sheet list, makes the condition False and skips
        ' the FilterOn submenu.
        If Not sheet?.Report?.Sheets.IsNullOrEmpty Then
            Dim comm = New Comando(ValmeZo.Language.Literals.FilterOn, pred.NewSheetsAppliesToCommands(sheet.Report.Sheets))
            ' The grayscale check on FilterOn marks a filter limited to more than one sheet, which
            ' the single-sheet entry above cannot show.
            If pred.SheetFilterMode = SheetFilterMode.NotGlobal AndAlso pred.SheetsFiltered.Count > 1 Then
                comm.Icono = Recursos.BitmapImage("/Resources/img/16x16/check_grayscale.png")
            End If
            Yield comm
        End If

        ' Offered whatever the current mode is; from global it leaves every other sheet selected.
        Yield New Comando(ValmeZo.Language.Literals.DoNotFilterOnThisSheet, Sub() pred.ExcludeSheet(sheet))
    End Function

    ''' <summary>
    ''' Yields one toggle entry per value in the business item's list of values, and nothing when
    ''' that list is Nothing.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Iterator Function NewValueListCommands(pred As Predicate) As IEnumerable(Of Comando)
        ' The ?. operator gives Nothing when the predicate has no business item.
        Dim list = pred.BusinessItem?.ListOfValues()
        If list IsNot Nothing Then
            For Each value In list
                Yield pred.AddExpressionCommand(value)
            Next
        End If
    End Function

End Module
