' Provides a panel for editing one report filter predicate, backed by the nested
' PredicateViewModel that holds a working predicate rebuilt from the original's serialized form.
' The user switches between simple selection, multiple selection, subquery, advanced operator and
' free formula views; each switch rewrites the operator to suit the view and regenerates the SQL
' text. Typing in the formula view reparses the SQL into a new working predicate. On accept,
' GuardarCambios parses and checks the result and normalizes date operators. The shared Edit and
' AbrirNuevoFiltro methods then either merge the working predicate back into the original through
' ModificarFiltro or hand it to the caller.
Imports ValmeZo
Imports Crono.Sql
Imports ValmeZo.Model
Imports System.ComponentModel
Imports DorsaVel.Paneles
Imports DorsaVel.Controls
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Input

Namespace Reports
Partial Public Class PanelPropiedadesFiltro
    Inherits PanelBase
    Implements IBusinessItemReceiver

    ''' <summary>
    ''' Built in the constructor before InitializeComponent and used as the DataContext, so bindings
    ''' in the markup find it when they are created.
    ''' </summary>
    Private ReadOnly ViewModel As PredicateViewModel

    ''' <summary>
    ''' Returns the view model's current SQL text, or Nothing if the view model is missing.
    ''' </summary>
    Friend Function SQL() As String
        Return ViewModel?.SQL
    End Function

    Friend Sub New(p As PredicateBase, parentExpression As CronoExpression, report As IReport)
        MyBase.New(ValmeZo.Language.Literals.FilterProperties)

        ' The view model keeps a reference to this panel so it can later reach ValueListSimple and
        ' ValueListMultiple, which exist only once InitializeComponent has run.
        Me.ViewModel = New PredicateViewModel(p, parentExpression, report, Me)

        Me.DataContext = Me.ViewModel

        InitializeComponent()

        Me.AcceptIconVisible = False

        SetOpenSize()
    End Sub

    ''' <summary>
    ''' When the active window already shows a filter panel, as happens when a filter is opened from
    ''' inside another one, the new panel opens 50 units smaller each way. For example, an 800 by
    ''' 700 parent gives 750 by 650; any other case uses the fixed 695 by 675.
    ''' </summary>
    Private Sub SetOpenSize()
        Dim ventana = CronoApplication.Current?.GetActiveWindow()
        If TypeOf ventana Is VentanaBase AndAlso TypeOf TryCast(ventana, VentanaBase).Panel Is PanelPropiedadesFiltro Then
            Dim panel = TryCast(ventana, VentanaBase)?.Panel
            StartSize = New Size(panel.ActualWidth - 50, panel.ActualHeight - 50)
        Else
            StartSize = New Size(695, 675)
        End If
    End Sub

    ''' <summary>
    ''' Resolves the Auto view on load. Equality picks simple selection and multiple equality picks
    ''' multiple selection, but only when the business item offers a list of values. A subquery
    ''' operator picks the subquery view. Anything else goes to advanced operators if allowed, and
    ''' otherwise to the formula. A stored advanced operators view holding a subquery operator is
    ''' moved to the subquery view.
    ''' </summary>
    Private Sub OnLoaded() Handles MyBase.Loaded
        If ViewModel.EditView = PredicateEditView.Auto Then
            If ViewModel.Operator = OperatorType.Igual AndAlso ViewModel.IsSimpleSelectionViewEnabled Then
                ViewModel.EditView = PredicateEditView.SimpleSelection
            ElseIf ViewModel.Operator = OperatorType.IgualMultiple AndAlso ViewModel.IsMultipleSelectionViewEnabled Then
                ViewModel.EditView = PredicateEditView.MultipleSelection
            ElseIf ViewModel.IsSubqueryOperator Then
                ViewModel.EditView = PredicateEditView.Subquery
            Else
                If ViewModel.IsAdvancedOperatorsViewEnabled Then
                    ViewModel.EditView = PredicateEditView.AdvancedOperators
                Else
                    ViewModel.EditView = PredicateEditView.AdvancedFormula
                End If
            End If
        Else
            If ViewModel.IsSubqueryOperator AndAlso ViewModel.EditView = PredicateEditView.AdvancedOperators Then
                ViewModel.EditView = PredicateEditView.Subquery
            End If
        End If
    End Sub

    ''' <summary>
    ''' A double click in a value list accepts the panel directly.
    ''' </summary>
    Private Sub OnListaDobleClick(sender As Object, e As MouseButtonEventArgs)
        Aceptar()
    End Sub

    ''' <summary>
    ''' Only the formula view accepts dropped business items. The item's usable name is appended to
    ''' the text and the caret is moved to the end, with the column set to the text length and the
    ''' row to the line count.
    ''' </summary>
    Public Sub RecibirObjeto(o As ICommonBusinessItem) Implements IBusinessItemReceiver.RecibirObjeto
        If ViewModel.EditView = PredicateEditView.AdvancedFormula Then
            txtFormula.Text += o.UsableName
            txtFormula.Source.Position = New System.Drawing.Point(txtFormula.Text.Length, txtFormula.Text.Lineas.Count)
            ' Focus is requested at Render priority so it is applied after the current input
            ' handling has finished.
            Dispatcher.BeginInvoke(Sub() txtFormula.Focus(), System.Windows.Threading.DispatcherPriority.Render)
        End If
    End Sub

    ''' <summary>
    ''' Returns False to reject the accept, after showing a message. Predicates built in the views
    ''' must carry at least the operator's minimum number of expressions. For example, a minimum of
    ''' 2 with one chosen value reports that 2 values must be selected. Multi predicates and the
    ''' formula view skip this count check.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        If ViewModel.IsMultiPredicate = False AndAlso ViewModel.EditView <> PredicateEditView.AdvancedFormula AndAlso ViewModel.Operator.MinimoSubInstrucciones > 0 AndAlso ViewModel.Operator.MinimoSubInstrucciones > ViewModel.Expresiones.Count Then
            UserInteraction.BoxError(String.Format(ValmeZo.Language.Literals.AtLeastParameterParameterMustBeSelected, ViewModel.Operator.MinimoSubInstrucciones, IIf(ViewModel.Operator.MinimoSubInstrucciones = 1, ValmeZo.Language.Literals.ValueLowercase, ValmeZo.Language.Literals.ValuesLowercase)))
            Return False
        Else
            Try

                Dim sqlTexto As String

                ' The formula view takes its text from the SQL property, while the other views
                ' serialize the working predicate, which then has to be a CronoExpression.
                If ViewModel.EditView = PredicateEditView.AdvancedFormula Then
                    sqlTexto = ViewModel.SQL
                Else
                    sqlTexto = DirectCast(ViewModel.CurrentPredicate, CronoExpression).CronoSql
                End If

                ' The text is parsed against the original catalog and regenerated, so the
                ' parameter check below works on the normalized SQL rather than on what was typed.
                Dim p = sqlTexto.ToExpression(ViewModel.Catalog)
                sqlTexto = p.CronoSql

                If p.IsPredicate = False Then
                    UserInteraction.BoxError(ValmeZo.Language.Literals.TheExpressionIsNotAFilter)
                    Return False
                Else
                    ' The parameters used by the expression are checked against the
                    ' ParameterDependent of the working predicate.
                    If sqlTexto.TryToExpression(ViewModel.Catalog).CheckExpressionParameters(DirectCast(ViewModel.CurrentPredicate, CronoExpression).ParameterDependent, ViewModel.Catalog) = False Then
                        UserInteraction.Box(ValmeZo.Language.Literals.YouMustDefinieVariableToUseThem)
                        Return False
                    End If
                End If
            Catch ex As Crono.Sql.SyntaxErrorException
                UserInteraction.Box(ex)
                Return False
            Catch ex As Exception
                UserInteraction.Box(ex)
                Return False
            End Try

            ' These normalizations run after the parse checks, so the operators and values they
            ' rewrite are not parsed again here.
            ValidateSubquery()

            ValidateDatesOperator()

            ' Records the chosen view on the predicate so that ModificarFiltro can copy it to the
            ' original and the panel can reopen in the same view.
            ViewModel.CurrentPredicate.EditView = ViewModel.EditView
            Return True

        End If
    End Function

    Private Sub ValidateSubquery()
        ' EXISTS and NOT EXISTS take no comparison value, so any value left over from an earlier
        ' operator is cleared.
        If {OperatorType.Exists, OperatorType.NotExists}.Contains(ViewModel.Operator) Then
            CType(ViewModel.CurrentPredicate, CronoExpression).Value = Nothing
        End If
    End Sub

    ''' <summary>
    ''' For date filters, chooses the operator from the selected values. Several values forming an
    ''' unbroken run of days become a Between of the first and last date. For example, five values
    ''' spanning five days give 4 + 1 = 5, which equals the count. Three values spread over five
    ''' days give 5 against 3, so the list is kept and a single value operator is widened to its
    ''' list form.
    ''' </summary>
    Private Sub ValidateDatesOperator()
        If ViewModel.DataType Is GetType(Date) Then
            If ViewModel.SelectedValues.Count > 1 Then
                Dim d1 = CDate(ViewModel.SelectedValues.Min)
                Dim d2 = CDate(ViewModel.SelectedValues.Max)
                Dim totalDias = d2.Subtract(d1).Days + 1
                Dim diasEnSeleccion = ViewModel.SelectedValues.Count

                ' The negated list operators keep their explicit list even for a run of days,
                ' since Between has no negated form here.
                If totalDias = diasEnSeleccion AndAlso Not {OperatorType.NotInList, OperatorType.DontExistInList, OperatorType.NotBelonsTo}.Contains(ViewModel.Operator) Then
                    'Obtimizo la selección de valores
                    ViewModel.Operator = OperatorType.Between
                    ViewModel.SelectedValues = {d1, d2}
                Else
                    If ViewModel.Operator = OperatorType.Different Then
                        ViewModel.Operator = OperatorType.NotInList
                    ElseIf ViewModel.Operator = OperatorType.Igual Then
                        ViewModel.Operator = OperatorType.IgualMultiple
                    End If
                End If
            Else
                ' With one value or none, the list and range operators fall back to their single
                ' value forms.
                If ViewModel.Operator = OperatorType.NotInList Then
                    ViewModel.Operator = OperatorType.Different
                ElseIf {OperatorType.IgualMultiple, OperatorType.Between}.Contains(ViewModel.Operator) Then
                    ViewModel.Operator = OperatorType.Igual
                End If
            End If
        End If
    End Sub


    ''' <summary>
    ''' Edits an existing filter in place and returns whether the user accepted.
    ''' </summary>
    Public Shared Function AbrirModificarFiltro(p As PredicateBase, Optional report As IReport = Nothing) As Boolean
        Return Edit(p, Nothing, report)
    End Function

    ''' <summary>
    ''' A column expression whose where clause has exactly one predicate is edited through that
    ''' predicate; otherwise the whole where clause is edited as one group.
    ''' </summary>
    Public Shared Function AbrirModificarFiltroColumna(exp As CronoExpression) As Boolean
        Dim p As PredicateBase
        If exp.WhereClause IsNot Nothing AndAlso exp.WhereClause.Predicados.Count = 1 Then
            p = exp.WhereClause.Predicados.Single
        Else
            p = exp.WhereClause
        End If
        Return Edit(p, exp, Nothing)
    End Function

    ''' <summary>
    ''' Shows the panel. Only on accept is the working predicate merged into p, and the parent's
    ''' filter type is taken from the view model. On cancel the original is left untouched.
    ''' </summary>
    Public Shared Function Edit(p As PredicateBase, parentExpression As CronoExpression, report As IReport)
        Dim panel As New PanelPropiedadesFiltro(p, parentExpression, report)
        If VentanaBase.MostrarVentana(panel) Then
            ModificarFiltro(p, panel.ViewModel.CurrentPredicate)

            If parentExpression IsNot Nothing Then
                parentExpression.FilterType = panel.ViewModel.ParentFilterType
            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' The template only seeds the panel. The accepted working predicate itself is returned, or
    ''' Nothing when the user cancels.
    ''' </summary>
    Public Shared Function AbrirNuevoFiltro(plantilla As PredicateBase, Optional report As IReport = Nothing) As PredicateBase
        Dim panel As New PanelPropiedadesFiltro(plantilla, Nothing, report)
        If VentanaBase.MostrarVentana(panel) Then
            Return panel.ViewModel.CurrentPredicate
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Merges an edited predicate into the source object so that existing references to the source
    ''' see the change. EndUpdate sits in Finally so the update bracket is closed even when a merge
    ''' throws.
    ''' </summary>
    Friend Shared Sub ModificarFiltro(source As PredicateBase, newPredicate As PredicateBase)

        source.BeginUpdate()
        Try

        If TypeOf source Is MultiPredicate Then
            ModificarMultipredicado(source, newPredicate)
        ElseIf TypeOf source Is Predicate Then
            If TypeOf newPredicate Is PredicateBase Then
                ModificarPredicado(source, newPredicate)
            End If
        End If

        source.EditView = newPredicate.EditView

        Finally
            source.EndUpdate()
        End Try

    End Sub

    ''' <summary>
    ''' There are three cases. A nested group takes the result's combine type, children and flags. A
    ''' root group keeps its own flags and only swaps children, as long as the result is enabled and
    ''' combines the same way. Anything else is replaced in its parent, or, at the root, cleared and
    ''' left holding the result as its single child.
    ''' </summary>
    Private Shared Sub ModificarMultipredicado(source As MultiPredicate, final As PredicateBase)
        Dim multiFinal = TryCast(final, MultiPredicate)
        source.Name = final.Name

        If multiFinal IsNot Nothing AndAlso source.Padre IsNot Nothing Then

            source.TipoFiltro = multiFinal.TipoFiltro
            source.Predicados.ReplacePredicates(multiFinal.Predicados)

            source.IsEnabled = multiFinal.IsEnabled
            source.IsInverted = multiFinal.IsInverted
            source.SheetsFiltered = multiFinal.SheetsFiltered
        ElseIf multiFinal IsNot Nothing AndAlso source.Padre Is Nothing AndAlso source.TipoFiltro = multiFinal.TipoFiltro AndAlso multiFinal.IsEnabled Then

            source.Predicados.ReplacePredicates(multiFinal.Predicados)

        Else

            If source.Padre IsNot Nothing Then
                source.Padre.Replace(source, final)
            Else
                source.Predicados.Clear()
                source.Predicados.Add(final)
            End If

        End If

    End Sub

    ''' <summary>
    ''' A simple result overwrites the source field by field, including its where clause. A group
    ''' result has to go into the source's parent group. It is inserted whole when it is disabled or
    ''' combines differently from the parent, and otherwise its own predicates replace the source
    ''' within the parent. Any other parent type throws.
    ''' </summary>
    Private Shared Sub ModificarPredicado(source As Predicate, final As PredicateBase)
        If TypeOf final Is Predicate Then

            Dim simpleFinal = CType(final, Predicate)

            source.Name = final.Name
            source.Operator = simpleFinal.Operator
            source.Value = CType(final, CronoExpression).Value
            source.Expresiones.AsignarExpresiones(simpleFinal.Expresiones)

            source.WhereClause.UpdateMultiPredicate(CType(simpleFinal, CronoExpression).WhereClause)

            source.IsEnabled = final.IsEnabled
            source.IsInverted = final.IsInverted
            source.SheetsFiltered = final.SheetsFiltered

        ElseIf TypeOf final Is MultiPredicate Then
            Dim multiFinal = CType(final, MultiPredicate)

            If TypeOf source.ParentExpression Is MultiPredicate Then

                Dim parent = CType(source.ParentExpression, MultiPredicate)

                If multiFinal.IsEnabled = False OrElse parent.TipoFiltro <> multiFinal.TipoFiltro Then
                    parent.Predicados.Replace(source, multiFinal)
                Else
                    parent.Predicados.ReplaceForRange(source, multiFinal.Predicados)
                End If
            Else
                Throw New NotImplementedException(String.Format(ValmeZo.Language.Literals.TheParentTypeIsParameterWithCronoSqlColonParameter, source.ParentExpression?.GetType.ToString, source.ParentExpression?.CronoSql))
            End If
        End If
    End Sub

#Region "ViewModel"
    ''' <summary>
    ''' The working state of the panel. CurrentPredicate is the predicate being edited, SQL is its
    ''' text for the formula view, and EditView selects which view edits it.
    ''' </summary>
    Friend Class PredicateViewModel
        Inherits NotifyPropertyChanged

        ''' <summary>
        ''' Serialized form of CurrentPredicate taken at the end of every EditView assignment;
        ''' HasChangedInCurrentView compares against it.
        ''' </summary>
        Private _CurrentPredicateWithoutModificationsOnCurrentView As String
        Private _EditView As PredicateEditView
        ''' <summary>
        ''' Value lists that currently have their SelectedValues bound to this view model, so each
        ''' view switch can unbind exactly those.
        ''' </summary>
        Private BindedValueLists As New List(Of ControlListValores)
        ''' <summary>
        ''' Serialized predicate restored when the user leaves a view without changing anything
        ''' there.
        ''' </summary>
        Private LastAcceptedPredicate As String
        Private _SQL As String
        Private _Name As String
        ''' <summary>
        ''' Sheet list kept while CurrentPredicate is Nothing, so it can be given to the next
        ''' predicate.
        ''' </summary>
        Private _Sheets As IEnumerable(Of String)
        Private _Report As IReport
        Private WithEvents _CurrentPredicate As PredicateBase
        Private _ParentFilterType As FilterType
        Private ReadOnly OriginalPredicate As PredicateBase
        Private ReadOnly Panel As PanelPropiedadesFiltro
        Private _ParentExpression As CronoExpression
        ''' <summary>
        ''' Shared counter giving each view model its own GUID number.
        ''' </summary>
        Private Shared Contador As Integer = 0
        Private ReadOnly GUID As Integer

        ''' <summary>
        ''' Switching views adjusts the predicate's operator for the new view and regenerates SQL
        ''' from it. The switch is refused with a message when no parsed predicate exists and the
        ''' target is not the formula view. Outside a loaded panel, except in tests, only the list
        ''' bindings are changed.
        ''' </summary>
        Property EditView As PredicateEditView
            Get
                Return _EditView
            End Get
            Set(value As PredicateEditView)

                ' Lists that do not belong to the target view are unbound first, so they cannot
                ' write their selection into the predicate of another view.
                If BindedValueLists.Contains(Panel.ValueListSimple) AndAlso value <> PredicateEditView.SimpleSelection Then
                    UnBindSelectedValues(Panel.ValueListSimple)
                End If

                If BindedValueLists.Contains(Panel.ValueListMultiple) AndAlso value <> PredicateEditView.MultipleSelection Then
                    UnBindSelectedValues(Panel.ValueListMultiple)
                End If

                If value <> Me.EditView Then
                    If Panel.IsLoaded OrElse CurrentDomain.IsTesting Then
                        If value <> PredicateEditView.AdvancedFormula AndAlso CurrentPredicate Is Nothing Then
                            UserInteraction.Box(ValmeZo.Language.Literals.TheDefinitionContainsSyntaxError)
                        Else
                            If CurrentPredicate IsNot Nothing Then
                                ' Runs before _EditView is updated, so inside it EditView still
                                ' names the view being left.
                                ChangeOperatorAccordingView(value)

                                Dim nuevoSql = CurrentPredicate.SydadexSqlWithoutUnnecessaryGuids

                                If Not nuevoSql.EsEquivalente(Me._SQL) Then
                                    ' The backing field is set directly, bypassing the SQL setter,
                                    ' so that ActualizarExpresion does not reparse and replace the
                                    ' predicate that was just adjusted.
                                    Me._SQL = nuevoSql
                                    RaisePropertyChanged(NameOf(SQL))
                                End If

                            End If

                            Me._EditView = value

                        End If

                        ' Raised even when the switch is refused, so a bound selector falls back
                        ' to the unchanged view.
                        RaisePropertyChanged()

                    End If

                End If

                If value = PredicateEditView.SimpleSelection Then
                    BindSelectedValues(Panel.ValueListSimple)
                End If

                If value = PredicateEditView.MultipleSelection Then
                    BindSelectedValues(Panel.ValueListMultiple)
                End If

                ' Baseline for HasChangedInCurrentView in the view that has just been entered.
                _CurrentPredicateWithoutModificationsOnCurrentView = CurrentPredicate?.CronoSerialize

            End Set
        End Property

        ''' <summary>
        ''' The list is first given the current values and then bound two ways with PropertyChanged
        ''' updates, so each click writes straight into SelectedValues.
        ''' </summary>
        Private Sub BindSelectedValues(list As ControlListValores)
            list.SelectedValues = SelectedValues
            list.SetBinding(ControlListValores.SelectedValuesProperty, New Binding("SelectedValues") With {.Mode = BindingMode.TwoWay, .UpdateSourceTrigger = UpdateSourceTrigger.PropertyChanged})
            BindedValueLists.Add(list)
        End Sub

        Private Sub UnBindSelectedValues(list As ControlListValores)
            list.ClearBinding(ControlListValores.SelectedValuesProperty)
            BindedValueLists.Remove(list)
        End Sub

        Private Function HasChangedInCurrentView() As Boolean
            ' Serialized text is compared, so any change that alters the serialization counts as
            ' an edit.
            Return Not _CurrentPredicateWithoutModificationsOnCurrentView = CurrentPredicate.CronoSerialize
        End Function

        ''' <summary>
        ''' If the user only passed through the previous view without editing, the predicate last
        ''' accepted is restored, so repeated switching does not pile up operator rewrites.
        ''' Otherwise the current state becomes the new baseline. The operator is then fitted to the
        ''' target view.
        ''' </summary>
        Private Sub ChangeOperatorAccordingView(view As PredicateEditView)
            If EditView <> PredicateEditView.Auto AndAlso LastAcceptedPredicate.IsNotNullOrEmpty AndAlso Not HasChangedInCurrentView() Then

                Dim predicado = LastAcceptedPredicate.CronoDeserialize(Of PredicateBase)
                SetParentsToPredicate(predicado)
                CurrentPredicate = predicado

            Else
                LastAcceptedPredicate = CurrentPredicate.CronoSerialize
            End If

            If view = PredicateEditView.SimpleSelection Then
                ' Switching to the simple view keeps a multiple equality that still has several
                ' values, rather than dropping to a single equality.
                If [Operator] <> OperatorType.IgualMultiple OrElse SelectedValues.Count <= 1 Then
                    [Operator] = OperatorType.Igual
                End If
            ElseIf view = PredicateEditView.MultipleSelection Then
                [Operator] = OperatorType.IgualMultiple
            ElseIf view = PredicateEditView.Subquery Then
                ' Negated list operators map to NOT EXISTS; any other operator that is not already
                ' EXISTS or NOT EXISTS becomes EXISTS.
                If {OperatorType.NotIn, OperatorType.DontExistInList, OperatorType.NotBelonsTo}.Contains([Operator]) Then
                    [Operator] = OperatorType.NotExists
                ElseIf Not {OperatorType.Exists, OperatorType.NotExists}.Contains([Operator]) Then
                    [Operator] = OperatorType.Exists
                End If
            ElseIf view = PredicateEditView.AdvancedOperators Then
                ' The advanced view offers only the operators in PredicateOperators, so anything
                ' else is reset to equality.
                If Not PredicateOperators.Operators.Values.Contains([Operator]) Then
                    [Operator] = OperatorType.Igual
                End If
            End If
        End Sub

        ReadOnly Property Expresiones As Expresiones
            Get
                ' Nothing when the working predicate is a group or is missing.
                Return (TryCast(CurrentPredicate, Predicate))?.Expresiones
            End Get
        End Property

        Property SelectedValues As IEnumerable(Of Object)
            Get
                Dim exp = Expresiones
                If exp Is Nothing Then Return Nothing
                ' Returns a new list on each read, so changing it does not touch the expressions;
                ' assign the property instead.
                Return exp.Valores.ToList
            End Get
            Set(value As IEnumerable(Of Object))
                ' The operator is widened before the values are stored, so a single value operator
                ' never holds more than one value. For example, Igual with two values becomes
                ' IgualMultiple.
                If [Operator].EsSimple AndAlso value IsNot Nothing AndAlso value.Count > 1 Then
                    ChangeSimpleOperatorToMultiple()
                End If

                If GUID = Me.GUID Then
                    Expresiones?.AsignarExpresiones(value)
                End If

                RaisePropertyChanged()
            End Set
        End Property

        Private Sub ChangeSimpleOperatorToMultiple()
            If [Operator] = OperatorType.Igual Then
                [Operator] = OperatorType.IgualMultiple
            ElseIf [Operator] = OperatorType.Different Then
                [Operator] = OperatorType.NotInList
            End If
        End Sub

        ReadOnly Property BusinessItem() As ICommonBusinessItem
            Get
                Return CType(CurrentPredicate, CronoExpression)?.BusinessItem
            End Get
        End Property

        ReadOnly Property DataType As Type
            Get
                ' Falls back to Object when there is no business item, so the date comparisons
                ' made elsewhere in the panel fail.
                If BusinessItem IsNot Nothing Then
                    Return BusinessItem.GetDataType
                Else
                    Return GetType(Object)
                End If
            End Get
        End Property

        ''' <summary>The operators to pick from: those of PredicateOperators, without the separators of its groups.</summary>
        ReadOnly Property Operators As IEnumerable(Of EnumItem(Of OperatorType)) = PredicateOperators.Operators.Where(Function(op) op IsNot Nothing).ToList

        Property [Operator] As OperatorType
            Get
                ' Reads as 0 for groups or a missing predicate, and writes to them are ignored.
                Dim q = TryCast(CurrentPredicate, Predicate)
                If q IsNot Nothing Then
                    Return q.Operator
                Else
                    Return 0
                End If
            End Get
            Set(value As OperatorType)
                Dim q = TryCast(CurrentPredicate, Predicate)
                If q IsNot Nothing Then
                    If Not Me.Operator = value Then
                        q.Operator = value
                        RaisePropertyChanged()
                        ' IsSubqueryOperator is derived from the operator, so bound views must be
                        ' told when it changes.
                        RaisePropertyChanged(NameOf(IsSubqueryOperator))
                    End If
                End If
            End Set
        End Property

        ''' <summary>
        ''' Each change reparses the text into a new working predicate; setting the same text does
        ''' nothing.
        ''' </summary>
        Property SQL As String
            Get
                Return _SQL
            End Get
            Set(value As String)
                If Not _SQL = value Then
                    _SQL = value
                    ActualizarExpresion()
                End If
            End Set
        End Property

        Private Sub ActualizarExpresion()
            Try
                ' Parsing uses the original predicate's catalog, and regenerating the SQL surfaces
                ' errors from that step inside this Try as well.
                Dim e = SQL.ToExpression(OriginalPredicate.Catalog)
                e.CronoSql()

                If e.IsPredicate Then
                    Dim p = Predicate.CreatePredicate(e)
                    p.Name = Me.Name
                    SetParentsToPredicate(p)
                    CurrentPredicate = p
                Else
                    CurrentPredicate = Nothing
                End If

            Catch ex As Exception
                ' An empty text on a group filter becomes a new empty group, so clearing the
                ' formula still leaves a valid empty filter. Any other failure leaves no
                ' predicate.
                If SQL.IsNullOrEmpty AndAlso TypeOf OriginalPredicate Is MultiPredicate Then
                    CurrentPredicate = New MultiPredicate
                    SetParentsToPredicate(CurrentPredicate)
                Else
                    CurrentPredicate = Nothing
                End If

            End Try
        End Sub

        ''' <summary>
        ''' Attaches a rebuilt predicate to the original's parent. Catalog and ParameterDependent
        ''' are copied only when they differ from the parent's own.
        ''' </summary>
        Private Sub SetParentsToPredicate(p As PredicateBase)
            p.ParentExpression = OriginalPredicate.ParentExpression
            If OriginalPredicate.Catalog IsNot Nothing Then
                If OriginalPredicate.Catalog IsNot OriginalPredicate.ParentExpression?.Catalog Then
                    p.Catalog = OriginalPredicate.Catalog
                End If
            End If
            If OriginalPredicate.ParameterDependent IsNot Nothing Then
                If OriginalPredicate.ParameterDependent IsNot OriginalPredicate.ParentExpression?.ParameterDependent Then
                    p.ParameterDependent = OriginalPredicate.ParameterDependent
                End If
            End If

            If TypeOf p Is Predicate Then
                Dim first = p.Cast(Of Predicate).Expresiones?.EmptyIfNull.FirstOrDefault

                ' A subquery in the first expression is given its catalog here too, so it resolves
                ' names against the new parents.
                If TypeOf first Is Query Then
                    DirectCast(p.Cast(Of Predicate).Expresiones(0), Query).UpdateCatalog()
                End If
            End If

        End Sub

        ReadOnly Property IsSimpleSelectionViewEnabled As Boolean
            Get
                ' Simple selection needs a plain predicate whose business item has a list of
                ' values.
                Return TypeOf CurrentPredicate Is Predicate AndAlso DirectCast(CurrentPredicate, Predicate).BusinessItem IsNot Nothing AndAlso DirectCast(CurrentPredicate, Predicate).BusinessItem.HasListOfValues
            End Get
        End Property

        ReadOnly Property IsMultipleSelectionViewEnabled As Boolean
            Get
                Return IsSimpleSelectionViewEnabled
            End Get
        End Property

        Public ReadOnly Property IsAdvancedOperatorsViewEnabled As Boolean
            Get
                ' Advanced operators need a business item that is not itself a filter.
                Return CurrentPredicate IsNot Nothing AndAlso TryCast(CurrentPredicate, CronoExpression).BusinessItem IsNot Nothing AndAlso TryCast(CurrentPredicate, CronoExpression).BusinessItem.EsFiltro = False
            End Get
        End Property

        Public ReadOnly Property IsSubqueryViewEnabled As Boolean
            Get
                ' Subquery is offered for plain predicates with no business item, or with one that
                ' is not a filter.
                Return TypeOf CurrentPredicate Is Predicate AndAlso (TryCast(CurrentPredicate, CronoExpression).BusinessItem Is Nothing OrElse TryCast(CurrentPredicate, CronoExpression).BusinessItem.EsFiltro = False)
            End Get
        End Property

        Public ReadOnly Property LeftPart() As String
            Get
                If TypeOf CurrentPredicate Is Predicate Then
                    Return CType(CurrentPredicate, Predicate).LeftPartLegible
                Else
                    Return String.Empty
                End If
            End Get
        End Property

        Public ReadOnly Property Catalog As ICommonCatalog
            Get
                Return OriginalPredicate.Catalog
            End Get
        End Property

        Public ReadOnly Property IsMultiPredicate As Boolean
            Get
                Return TypeOf CurrentPredicate Is MultiPredicate
            End Get
        End Property

        ReadOnly Property IsSubqueryOperator As Boolean
            Get
                Return [Operator].EsSubConsulta
            End Get
        End Property

        Public ReadOnly Property MultiPredicate As MultiPredicate
            Get
                Return TryCast(CurrentPredicate, MultiPredicate)
            End Get
        End Property

        ''' <summary>
        ''' Reads from the working predicate when there is one, and otherwise from the stored name,
        ''' so the name survives the periods when the SQL does not parse.
        ''' </summary>
        Public Property Name As String
            Get
                If CurrentPredicate IsNot Nothing Then
                    Return CurrentPredicate.Name
                Else
                    Return _Name
                End If
            End Get
            Set(value As String)

                ' An empty name is stored as Nothing, so ShowChangeName treats it as no name.
                If value.IsNullOrEmpty Then value = Nothing

                _Name = value

                If CurrentPredicate IsNot Nothing Then CurrentPredicate.Name = value

                RaisePropertyChanged()
                RaisePropertyChanged(NameOf(ShowChangeName))
            End Set
        End Property

        Public ReadOnly Property ShowChangeName As Boolean
            Get
                Return Name.IsNotNullOrEmpty
            End Get
        End Property

        Public ReadOnly Property Report As IReport
            Get
                Return _Report
            End Get
        End Property

        ''' <summary>
        ''' Each new predicate inherits the sheet list of the one it replaces, and the list is
        ''' stashed while no predicate exists. It also takes the stored name and the current view.
        ''' Every property derived from the predicate is raised afterwards.
        ''' </summary>
        Public Property CurrentPredicate As PredicateBase
            Get
                Return _CurrentPredicate
            End Get
            Set(value As PredicateBase)
                If value Is Nothing AndAlso _CurrentPredicate IsNot Nothing Then
                    _Sheets = _CurrentPredicate.SheetsFiltered
                End If

                If _CurrentPredicate Is Nothing AndAlso value IsNot Nothing AndAlso _Sheets IsNot Nothing Then
                    value.SheetsFiltered = _Sheets
                    _Sheets = Nothing

                ElseIf _CurrentPredicate IsNot Nothing AndAlso value IsNot Nothing Then
                    value.SheetsFiltered = _CurrentPredicate.SheetsFiltered
                End If

                If value IsNot Nothing Then
                    If Me._Name.IsNotNullOrEmpty Then value.Name = Me._Name
                    value.EditView = Me.EditView
                End If

                _CurrentPredicate = value
                RaisePropertyChanged()
                RaisePropertyChanged(NameOf(IsMultiPredicate))
                RaisePropertyChanged(NameOf(MultiPredicate))
                RaisePropertyChanged(NameOf([Operator]))
                RaisePropertyChanged(NameOf(Expresiones))
                RaisePropertyChanged(NameOf(BusinessItem))
                RaisePropertyChanged(NameOf(IsSimpleSelectionViewEnabled))
                RaisePropertyChanged(NameOf(IsMultipleSelectionViewEnabled))
                RaisePropertyChanged(NameOf(IsAdvancedOperatorsViewEnabled))
                RaisePropertyChanged(NameOf(LeftPart))
                RaisePropertyChanged(NameOf(DataType))
                RaisePropertyChanged(NameOf(Name))
            End Set
        End Property


        Property ParentFilterType As FilterType
            Get
                Return _ParentFilterType
            End Get
            Set(value As FilterType)
                _ParentFilterType = value
                RaisePropertyChanged()
            End Set
        End Property


        ReadOnly Property ParentExpression As CronoExpression
            Get
                Return _ParentExpression
            End Get
        End Property

        ''' <summary>
        ''' Works on a predicate rebuilt from the original's serialization, so edits stay in the
        ''' view model until Edit merges them back. _EditView is set before CurrentPredicate so the
        ''' setter stamps the original's view onto the rebuilt predicate.
        ''' </summary>
        Sub New(original As PredicateBase, parentExpr As CronoExpression, sourceReport As IReport, ownerPanel As PanelPropiedadesFiltro)
            Me.GUID = Contador
            Contador += 1
            Me.Panel = ownerPanel
            Me._Report = sourceReport
            Me._EditView = original.EditView

            Me.OriginalPredicate = original
            Me.CurrentPredicate = original.CronoSerialize.CronoDeserialize(Of PredicateBase)
            SetParentsToPredicate(Me.CurrentPredicate)

            LastAcceptedPredicate = CurrentPredicate.CronoSerialize

            Me._Name = CurrentPredicate.Name

            If parentExpr IsNot Nothing Then
                Me._ParentExpression = parentExpr
                Me.ParentFilterType = parentExpr.FilterType
            End If

            ' The fields are set directly so the SQL setter does not reparse; CronoSql is the
            ' fallback when the first form is empty.
            Me._SQL = OriginalPredicate.SydadexSqlWithoutUnnecessaryGuids

            If SQL.IsNullOrEmpty Then
                Me._SQL = OriginalPredicate.CronoSql
            End If

            ' A date Between within one calendar year is opened as an explicit list of every day
            ' in the range. For example, the 3rd to the 5th of a month becomes three selected
            ' dates, so the selection views can show it.
            If Me.Operator = OperatorType.Between AndAlso DataType Is GetType(Date) AndAlso SelectedValues.Count = 2 AndAlso CDate(SelectedValues(0)).Year = CDate(SelectedValues(1)).Year Then
                [Operator] = OperatorType.IgualMultiple
                SelectedValues = DatesBetween(CDate(SelectedValues.First), CDate(SelectedValues.Last)).Cast(Of Object)
            End If
        End Sub

        ''' <summary>
        ''' Because _CurrentPredicate is declared WithEvents, this handler follows whichever
        ''' predicate is current and refreshes the shown name when that predicate asks for an
        ''' update.
        ''' </summary>
        Private Sub OnCurrentPredicateNeedUpdate() Handles _CurrentPredicate.RequestUpdateEvent
            RaisePropertyChanged(NameOf(Name))
        End Sub

        ''' <summary>
        ''' Asks for a new name starting from the current one, and stores the answer through the
        ''' Name setter.
        ''' </summary>
        ReadOnly Property ChangeNameCommand As New Comando(Sub() Name = PanelCampoTexto.PreguntarTexto(ValmeZo.Language.Literals.NameColon, Nothing, Name))

    End Class
#End Region

End Class
End Namespace
