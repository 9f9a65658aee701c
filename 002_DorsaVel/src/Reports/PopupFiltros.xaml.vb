' Popup that edits one filter Predicate. The operator is chosen from a DevExpress menu of check
' items, and the values are chosen in ControlValores. The constructor builds the menu and sets a
' ViewModelClon over the predicate as DataContext. Abrir must then load that model before the
' popup shows. Accepting normalises the operator for dates, copies the operator and values to the
' predicate, raises CambiosAceptados and closes. The enable command and the properties dialog
' raise the same event. The current operator is kept only in the menu's check states.
Imports Slyce.Common.Enumarables
Imports Crono.Sql
Imports System.Windows
Imports ValmeZo
Imports DorsaVel.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives

Namespace Reports
    Partial Public Class PopupFiltros
        Inherits PopupDesvinculado

#Region "Props"

        Public ReadOnly Property ShowFilterTypes As Boolean
            Get
                Return [Operator] <> OperatorType.noop
            End Get
        End Property

        Public ReadOnly Property ShowEditPart As Boolean
            Get
                Return Not Predicado.EsPredicadoPredefinido AndAlso Not Predicado.EsPredicadoDeIndicador
            End Get
        End Property

        <ModelProperty>
        Public Property [Operator] As OperatorType
            Get
                ' Reads the operator as the DataContext of the single checked item. If none is
                ' checked, the type's default value comes back. The setter below leaves only
                ' matching items checked, which is what lets SingleOrDefault find at most one.
                Return PopUpMenuOperadores.Items _
                                            .Select(Function(mi As IBarItem) CType(mi, BarItem)) _
                                            .Where(Function(mi As BarItem) If(TryCast(mi, BarCheckItem)?.IsChecked, False)) _
                                            .Select(Function(mi As BarItem) mi.DataContext).SingleOrDefault
            End Get
            Set(ByVal value As OperatorType)
                ' Checks every item whose DataContext equals value and unchecks all other check
                ' items.
                For Each mi As BarCheckItem In PopUpMenuOperadores.Items.Where(Function(i) TypeOf i Is BarCheckItem)
                    mi.IsChecked = (mi.DataContext = value)
                Next
            End Set
        End Property


        <ModelProperty>
        Public Property BusinessItem As ICommonBusinessItem

        <ModelProperty>
        Public Property Expresiones As Expresiones

        <ModelProperty>
        Public Property IsEnabled As Boolean

        Public Property MostrarCheckBoxes As Boolean
            Get
                ' Multi-select checkboxes appear for list operators, and for dates whatever the
                ' operator is. Setting True switches to in and setting False switches to Equals.
                Return OperadorMarcaMultiple([Operator]) OrElse DataType = GetType(Date)
            End Get
            Set(value As Boolean)
                If value Then
                    [Operator] = OperatorType.in
                Else
                    [Operator] = OperatorType.Equals
                End If
            End Set
        End Property

        Private ReadOnly Property EsCalendario As Boolean
            Get
                Return DataType = GetType(Date)
            End Get
        End Property

        Private ReadOnly PopUpMenuOperadores As PopupMenu
        Private ReadOnly Predicado As Predicate

        Public Property ValoresSeleccionados As IEnumerable(Of Object)
            Get
                Return ControlValores.SelectedValues
            End Get
            Set(ByVal value As IEnumerable(Of Object))
                ControlValores.SelectedValues = value
            End Set
        End Property

        Public ReadOnly Property DataType As Type
            Get

                ' Without a business item the type falls back to Object, so EsCalendario is then
                ' false.
                If BusinessItem IsNot Nothing Then
                    Return BusinessItem.GetDataType
                Else
                    Return GetType(Object)
                End If

            End Get
        End Property

#End Region

#Region "Commands"

        ''' <summary>
        ''' The can-execute check passes only a value that differs from the current IsEnabled.
        ''' </summary>
        Public ReadOnly Property ChangeIsEnabledCommand As Comando = New Comando(AddressOf ChangeIsEnabled, Function(newvalue As Boolean) Not IsEnabled = newvalue)

#End Region

#Region "Events"

        Public Event CambiosAceptados As EventHandler

#End Region

#Region "Constructor"

        Public Sub New(ByVal p As Predicate, elementoPadre As FrameworkElement)

            ' Llamada necesaria para el diseñador.
            InitializeComponent()

            Predicado = p

            ParentElement = elementoPadre

            ' Each operator entry becomes a command that sets that operator and accepts at once.
            ' Nothing entries stay Nothing. The menu must exist before the default operator is
            ' set, because the Operator property reads and writes the menu's items.
            PopUpMenuOperadores = DXFunctions.CrearPopUpMenu(PredicateOperators.Operators.Select(Function(e)
                                                                                                      Return If(e Is Nothing, Nothing, New Comando(e.Value, e.Display, Sub() SetOperadorYAceptar(e.Value)))
                                                                                                  End Function).
                                                                                                 ToList)

            ' Valor por defecto
            [Operator] = OperatorType.Equals

            BarManager.SetDXContextMenu(btnFiltrosAvanzados, PopUpMenuOperadores)

            ' The ModelProperty members receive the predicate's values only when Abrir calls
            ' LoadModel on this view model.
            Me.DataContext = New ViewModelClon(Of Predicate)(p, Me)

        End Sub

#End Region

#Region " Overrides "

        ''' <summary>
        ''' A double click accepts with Equals. For dates, ValidateOperatorForDates may widen this
        ''' to in or between when several values are selected.
        ''' </summary>
        Private Sub ControlListaValores_DoubleClick(sender As Object, e As RoutedEventArgs) Handles ControlValores.ControlMouseDoubleClick
            SetOperadorYAceptar(OperatorType.Equals)
        End Sub

        Private Function OperadorMarcaMultiple(o As OperatorType) As Boolean
            Return o.EsLista
        End Function

#End Region

        Public Sub Abrir()
            ' The model is loaded first because Expresiones is read right after to seed the
            ' selected values.
            CType(DataContext, IViewModel).LoadModel()

            Me.NotifySomePropertiesMightHaveChanged()

            ValoresSeleccionados = Expresiones.Select(Function(c) c.Value)

            ' The advanced-filter image stays hidden for Equals and in, the operators a plain
            ' selection gives, and shows for any other operator.
            If {OperatorType.Equals, OperatorType.in}.Contains([Operator]) Then
                imgAvanzados.Visibility = Visibility.Hidden
            Else
                imgAvanzados.Visibility = Visibility.Visible
            End If

            Me.IsOpen = True
        End Sub

        Public Sub Cerrar()
            Me.IsOpen = False
        End Sub

        Private Sub EliminarFiltro()
            Cerrar()
            ' The popup closes first, and then the predicate is removed from its parent's
            ' collection.
            Predicado.Padre.Remove(Predicado)
        End Sub

#Region "Filtros Predefinidos"

        Private Sub SetOperadorYAceptar(o As OperatorType)
            Me.Operator = o
            AceptarCambios()
        End Sub

        Private Sub AbrirCerrarListaFiltros()
            PopUpMenuOperadores.PlacementTarget = btnFiltrosAvanzados  ' Asignamos el control que queremos utilizar como padre del menu, la accion disparadora.
            PopUpMenuOperadores.Placement = PlacementMode.Right  ' Asignamos el estilo de popup a mostrar, Right es para mostrar el PopUp a la derecha del boton.
            ' Each call toggles the menu, so the same button both opens and closes it.
            PopUpMenuOperadores.IsOpen = Not PopUpMenuOperadores.IsOpen
        End Sub

        ''' <summary>
        ''' Only date items are adjusted. Several values move single-value operators to their list
        ''' forms, unless the dates form a run. One value or none moves list and range operators
        ''' back to single-value forms. For example, the 3rd and the 7th under Equals become in.
        ''' </summary>
        Private Sub ValidateOperatorForDates()
            If Not EsCalendario Then Exit Sub
            If ValoresSeleccionados.Count > 1 Then
                Dim minor As Date = ValoresSeleccionados.Min
                Dim major As Date = ValoresSeleccionados.Max
                ' Dates form an unbroken run when the span in days plus one equals their count,
                ' e.g. the 3rd to the 5th with three dates gives 2 + 1 = 3; they then collapse to
                ' between with only the two ends. This relies on each date appearing once. not_in,
                ' DontExistInList and NotBelonsTo are left alone, because they exclude the days.
                If (major.Subtract(minor).Days + 1) = ValoresSeleccionados.Count AndAlso Not {OperatorType.not_in, OperatorType.DontExistInList, OperatorType.NotBelonsTo}.Contains([Operator]) Then
                    [Operator] = OperatorType.between
                    ValoresSeleccionados = {minor, major}
                    Exit Sub
                End If
                ' Dates that are not in one run cannot form a range, so between becomes a list.
                If [Operator] = OperatorType.between Then
                    [Operator] = OperatorType.in
                    Exit Sub
                End If
                If [Operator] = OperatorType.not_equals Then
                    [Operator] = OperatorType.not_in
                    Exit Sub
                End If
                If [Operator] = OperatorType.Equals Then
                    [Operator] = OperatorType.in
                    Exit Sub
                End If
            Else
                If [Operator] = OperatorType.not_in Then
                    [Operator] = OperatorType.not_equals
                    Exit Sub
                End If
                If {OperatorType.in, OperatorType.between}.Contains([Operator]) Then
                    [Operator] = OperatorType.Equals
                    Exit Sub
                End If
            End If
        End Sub

#End Region

        Private Sub AceptarCambios()
            ' Normalising must come first so the predicate gets the adjusted operator and values.
            ' Expressions are written only when the edit part shows, that is, for predicates that
            ' are neither predefined nor indicator-based.
            ValidateOperatorForDates()
            Predicado.Operator = Me.Operator
            If ShowEditPart Then Expresiones.AsignarExpresiones(ValoresSeleccionados)
            ' Passing Nothing as the property name, by the usual property-change convention, tells
            ' listeners that every property may have changed.
            Predicado.RaisePropertyChanged(Nothing)
            RaiseEvent CambiosAceptados(Me, EventArgs.Empty)
            Cerrar()
        End Sub

        Private Sub ChangeIsEnabled(newValue As Boolean)
            ' Only IsEnabled is written here. The operator and values stay as they were on the
            ' predicate.
            Predicado.IsEnabled = newValue
            RaiseEvent CambiosAceptados(Me, EventArgs.Empty)
            Cerrar()
        End Sub

        Private Sub AbrirPropiedades(sender As Object, e As RoutedEventArgs)
            Cerrar()
            ' The popup closes before the properties dialog opens. Listeners are told only when
            ' that dialog reports a change.
            If PanelPropiedadesFiltro.AbrirModificarFiltro(Predicado, Nothing) Then
                RaiseEvent CambiosAceptados(Me, EventArgs.Empty)
            End If
        End Sub

    End Class
End Namespace
