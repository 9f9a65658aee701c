' A user control for choosing one or more values of an ICommonBusinessItem. When the item's data
' type is Date the values are edited in a DateNavigator calendar, and otherwise in a
' ControlListValores. Operator and ShowCheckBoxes drive each other in both directions, and the
' ChangingOperator flag ends the loop after one round. SelectedValues are held in a buffer until
' OnApplyTemplate finds the template parts and pushes the buffered values into them. Double-clicks
' are passed on as ControlMouseDoubleClick.
Imports ValmeZo

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Editors.DateNavigator

Namespace Controls
    Public Class ControlSeleccionarValoresDeObjeto
        Inherits UserControl

        ''' <summary>
        ''' Defaults to Object and can only be written through the key by the Protected setter.
        ''' </summary>
        Private Shared ReadOnly ActualDataTypePropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(ActualDataType), GetType(Type), GetType(ControlSeleccionarValoresDeObjeto), New FrameworkPropertyMetadata(GetType(Object)))

        Public Shared ReadOnly ActualDataTypeProperty As DependencyProperty = ActualDataTypePropertyKey.DependencyProperty

        Public Shared ReadOnly ObjectProperty As DependencyProperty = DependencyProperty.Register(NameOf([Object]), GetType(ICommonBusinessItem), GetType(ControlSeleccionarValoresDeObjeto), New FrameworkPropertyMetadata(AddressOf OnObjetoChanged))

        Public Shared ReadOnly OperatorProperty As DependencyProperty = DependencyProperty.Register(NameOf([Operator]), GetType(Sql.OperatorType), GetType(ControlSeleccionarValoresDeObjeto), New FrameworkPropertyMetadata(AddressOf OnOperatorChanged))

        Public Shared ReadOnly ShowCheckBoxesProperty As DependencyProperty = DependencyProperty.Register(NameOf(ShowCheckBoxes), GetType(Boolean), GetType(ControlSeleccionarValoresDeObjeto), New FrameworkPropertyMetadata(AddressOf OnShowCheckBoxesChanged))

        Private ChangingOperator As Boolean

        ''' <summary>
        ''' Buffers SelectedValues until the template parts exist. It starts as an empty list.
        ''' </summary>
        Private _SelectedValues As Object = New List(Of Object)

        Private _Calendario As DateNavigator

        Private _ControlLOV As ControlListValores

        Private _TemplateApplied As Boolean

        Public Sub New()

            InitializeComponent()

        End Sub

        Public Property ActualDataType As Type
            Get

                Return GetValue(ActualDataTypeProperty)

            End Get

            Protected Set(ByVal value As Type)

                SetValue(ActualDataTypePropertyKey, value)

            End Set
        End Property

        Public Property [Object] As ICommonBusinessItem
            Get

                Return GetValue(ObjectProperty)

            End Get

            Set(ByVal value As ICommonBusinessItem)

                SetValue(ObjectProperty, value)

            End Set
        End Property

        Private Shared Sub OnObjetoChanged(ByVal csvo As ControlSeleccionarValoresDeObjeto, ByVal e As DependencyPropertyChangedEventArgs)

            If csvo.Object IsNot Nothing Then

                csvo.ActualDataType = csvo.Object.GetDataType

            Else

                csvo.ActualDataType = GetType(Object)

            End If

            ' ShowCheckBoxes depends on the data type, so a new item recomputes it through the
            ' operator logic.
            OnOperatorChanged(csvo, e)

        End Sub

        Public Property [Operator] As Sql.OperatorType
            Get

                Return GetValue(OperatorProperty)

            End Get

            Set(ByVal value As Sql.OperatorType)

                SetValue(OperatorProperty, value)

            End Set
        End Property

        Private Shared Sub OnOperatorChanged(ByVal csvo As ControlSeleccionarValoresDeObjeto, ByVal e As DependencyPropertyChangedEventArgs)

            If Not csvo.ChangingOperator Then

                csvo.ChangingOperator = True

                ' Example: a Date item with Igual gives True. Setting ShowCheckBoxes here fires
                ' OnShowCheckBoxesChanged, but the flag makes it skip, so Operator is not
                ' overwritten.
                csvo.ShowCheckBoxes = csvo.Operator = Sql.OperatorType.Distinto Or csvo.Operator = Sql.OperatorType.NoDistinto Or csvo.ActualDataType = GetType(Date)

                csvo.ChangingOperator = False

            End If

        End Sub

        Public Property ShowCheckBoxes As Boolean
            Get

                Return GetValue(ShowCheckBoxesProperty)

            End Get
            Set(ByVal value As Boolean)

                SetValue(ShowCheckBoxesProperty, value)

            End Set
        End Property

        ''' <summary>
        ''' Unchecking on a Date item sets Operator to Igual. OnOperatorChanged then recomputes
        ''' ShowCheckBoxes as True because of the Date type. The result is checkboxes shown with
        ''' Operator Igual.
        ''' </summary>
        Private Shared Sub OnShowCheckBoxesChanged(ByVal csvo As ControlSeleccionarValoresDeObjeto, ByVal e As DependencyPropertyChangedEventArgs)

            If Not csvo.ChangingOperator Then

                If csvo.ShowCheckBoxes Then

                    csvo.Operator = Sql.OperatorType.Distinto

                Else

                    csvo.Operator = Sql.OperatorType.Igual

                End If

            End If

        End Sub

        Public Property SelectedValues As IEnumerable(Of Object)
            Get

                ' Before the template is applied the buffer is returned. After that the values are
                ' read live from whichever part is active.
                If Not _TemplateApplied Then

                    Return _SelectedValues

                ElseIf EsCalendario() Then

                    Return _Calendario.SelectedDates.Cast(Of Object)

                Else

                    Return _ControlLOV.ValoresSeleccionados

                End If

            End Get
            Set(ByVal values As IEnumerable(Of Object))

                If Not _TemplateApplied Then

                    _SelectedValues = values

                Else

                    If EsCalendario() Then

                        ' An empty selection on the calendar becomes today's date.
                        If values.Count = 0 Then

                            values = {Today}

                        ElseIf values.Count = 1 AndAlso values.Single Is Sql.SelectAll.Value Then

                            If [Object] IsNot Nothing AndAlso [Object].HasListOfValues Then

                                values = [Object].TryListOfValues

                            Else

                                values = {Today}

                            End If

                        End If

                        ' Entries that are not Date are dropped. When ShowCheckBoxes is False the
                        ' calendar's selection is left unchanged.
                        If ShowCheckBoxes Then

                            _Calendario.SelectedDates = values.Where(Function(v) TypeOf v Is Date).Select(Function(v) CDate(v)).ToList

                            Exit Property

                        End If

                    Else

                        _ControlLOV.ValoresSeleccionados = values

                        Exit Property

                    End If

                End If

            End Set
        End Property

        Public Overrides Sub OnApplyTemplate()

            MyBase.OnApplyTemplate()

            ' The calendar part is found by the name held in a language literal, and the list part
            ' is found by "LOV".
            _Calendario = Template.FindName(ValmeZo.Language.Literals.Calendar, Me)
            _ControlLOV = Template.FindName("LOV", Me)
            ' This flag must be set before the next line so that the setter routes the buffered
            ' values into the parts rather than back into the buffer.
            _TemplateApplied = True

            SelectedValues = _SelectedValues

        End Sub

        Public Event ControlMouseDoubleClick As RoutedEventHandler

        ''' <summary>
        ''' On the list, every double-click is forwarded. On the calendar, only double-clicks that
        ''' start inside a date cell button are forwarded, so clicks elsewhere in the navigator
        ''' raise nothing.
        ''' </summary>
        Private Sub OnControlMouseDoubleClick(sender As Object, e As MouseButtonEventArgs)

            If Not EsCalendario() OrElse DevExpress.Xpf.Core.Native.LayoutHelper.FindParentObject(Of DevExpress.Xpf.Editors.DateNavigator.Controls.DateNavigatorCalendarCellButton)(e.OriginalSource) IsNot Nothing Then

                RaiseEvent ControlMouseDoubleClick(sender, e)

            End If

        End Sub

        ''' <summary>
        ''' Chooses between the calendar and the list. SelectedValues and the double-click handler
        ''' both use this choice.
        ''' </summary>
        Private Function EsCalendario() As Boolean

            Return ActualDataType = GetType(Date)

        End Function

    End Class

End Namespace
