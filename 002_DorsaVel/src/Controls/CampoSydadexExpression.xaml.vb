' Edits a value that may be a plain constant or a full expression, mirroring it in two dependency
' properties. A change to Value is pushed into the current expression, or creates one when none
' exists; a change to Expresion, or an ExpressionChanged event from it, is pulled back into Value
' and ActualIsConstant, with the _IsChangingValue flag stopping that pull from echoing back as a
' push. The expression's handler is moved whenever Expresion changes, attached on Loaded and
' detached on Unloaded. Commands for value lists, clearing and the expression editor feed their
' results back through Value, and the edit mask is derived from the data type of Objeto.
Imports System.Windows
Imports System.Windows.Input
Imports DevExpress.Xpf
Imports DevExpress.Xpf.Editors
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Paneles

Namespace Controls
''' <summary>
''' Edits a value that is either a constant or an SydadexExpression. Value and Expresion are kept in
''' step, and ActualIsConstant tells which of the two the current content is.
''' </summary>
Public Class CampoSydadexExpression
  Inherits ControlModificarExpresionesBase

#Region "Propiedades de DependencyProperty"

  ''' <summary>
  ''' Registered read-only so only code holding the key, which is this class, can set it; it starts
  ''' as True, matching the state with no expression.
  ''' </summary>
  Private Shared ReadOnly ActualIsConstantPropertyKey As DependencyPropertyKey =
    DependencyProperty.RegisterReadOnly("ActualIsConstant", GetType(Boolean), GetType(CampoSydadexExpression),
                                        New FrameworkPropertyMetadata(True))

  Public Shared ReadOnly ActualIsConstantProperty As DependencyProperty = ActualIsConstantPropertyKey.DependencyProperty

  Public Shared ReadOnly ValueProperty As DependencyProperty = _
                        DependencyProperty.Register("Value", GetType(Object), GetType(CampoSydadexExpression), _
                                            New FrameworkPropertyMetadata(AddressOf OnValueChanged))

  Public Shared ReadOnly ExpresionProperty As DependencyProperty = _
                       DependencyProperty.Register("Expresion", GetType(SydadexExpression), GetType(CampoSydadexExpression), _
                                            New FrameworkPropertyMetadata(AddressOf OnExpresionChanged))

  Public Shared ReadOnly IsLOVButtonVisibleProperty As DependencyProperty =
                       DependencyProperty.Register("IsLOVButtonVisible", GetType(Boolean), GetType(CampoSydadexExpression))

  Public Shared ReadOnly IsFunctioButtonVisibleProperty As DependencyProperty =
                       DependencyProperty.Register("IsFunctioButtonVisible", GetType(Boolean), GetType(CampoSydadexExpression))

  Public Shared ReadOnly IsReadOnlyProperty As DependencyProperty = _
                      DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(CampoSydadexExpression))

  ''' <summary>
  ''' Defaults to True, so a double click on the combo box opens the popup unless this is turned off
  ''' or the field is read-only.
  ''' </summary>
  Public Shared ReadOnly ShowPopUpOnDoubleClickProperty As DependencyProperty =
                       DependencyProperty.Register("ShowPopUpOnDoubleClick", GetType(Boolean), GetType(CampoSydadexExpression), New FrameworkPropertyMetadata(True))

  ''' <summary>
  ''' Defaults to True, so Mask and MaskType are recalculated whenever Objeto changes.
  ''' </summary>
  Public Shared ReadOnly AutoDetectMaskFromObjectProperty As DependencyProperty =
                      DependencyProperty.Register("AutoDetectMaskFromObject", GetType(Boolean), GetType(CampoSydadexExpression), New FrameworkPropertyMetadata(True))

  Public Shared ReadOnly MaskProperty As DependencyProperty =
                       DependencyProperty.Register("Mask", GetType(String), GetType(CampoSydadexExpression), New FrameworkPropertyMetadata(String.Empty))

  Public Shared ReadOnly MaskTypeProperty As DependencyProperty =
                       DependencyProperty.Register("MaskType", GetType(MaskType), GetType(CampoSydadexExpression), New FrameworkPropertyMetadata(Editors.MaskType.None))

  Public Shared ReadOnly ValueTypeProperty As DependencyProperty =
                    DependencyProperty.Register("ValueType", GetType(Type), GetType(CampoSydadexExpression))

#End Region

#Region "Propiedades"

#Region "Expresion, Value y ActualIsConstant"

  Public Property ActualIsConstant As Boolean
    Get
      Return GetValue(ActualIsConstantProperty)
    End Get
    Protected Set(value As Boolean)
      ' A read-only dependency property can only be written through its key, not through its
      ' public identifier.
      SetValue(ActualIsConstantPropertyKey, value)
    End Set
  End Property

  Public Property Value As Object
    Get
      Return GetValue(ValueProperty)
    End Get
    Set(value As Object)
      SetValue(ValueProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Skips work while UpdateValueFromExpression is writing Value; otherwise copying the
  ''' expression's value into Value would write it straight back into the expression.
  ''' </summary>
  Private Shared Sub OnValueChanged(ce As CampoSydadexExpression, e As DependencyPropertyChangedEventArgs)
    If ce._IsChangingValue Then
      Return
    End If
    ' An existing expression is updated in place; with no expression a new one wraps the value,
    ' and setting Expresion then runs OnExpresionChanged, which resyncs Value and
    ' ActualIsConstant.
    If ce.Expresion IsNot Nothing Then
      ce.Expresion.Value = e.NewValue
      ce.ActualIsConstant = ce.Expresion.IsConstant
    Else
      ce.Expresion = New SydadexExpression(e.NewValue)
    End If
  End Sub

  Public Property Expresion As SydadexExpression
    Get
      Return GetValue(ExpresionProperty)
    End Get
    Set(value As SydadexExpression)
      SetValue(ExpresionProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Syncs Value from the new expression first, then moves the ExpressionChanged handler from the
  ''' old expression to the new one, so only the current expression drives the control.
  ''' </summary>
  Private Shared Sub OnExpresionChanged(ce As CampoSydadexExpression, e As DependencyPropertyChangedEventArgs)
    ce.UpdateValueFromExpression()
    If e.OldValue IsNot Nothing Then 'eliminamos el manejador del evento de cambio de valor de la expresion
      RemoveHandler DirectCast(e.OldValue, SydadexExpression).ExpressionChanged, AddressOf ce.UpdateValueFromExpression
    End If
    If e.NewValue IsNot Nothing Then 'agregamos el manejador del evento de cambio de valor de la expresion
      AddHandler DirectCast(e.NewValue, SydadexExpression).ExpressionChanged, AddressOf ce.UpdateValueFromExpression
    End If
  End Sub

  ''' <summary>
  ''' Adapter whose signature matches the ExpressionChanged handler; it ignores the sender and reads
  ''' the current Expresion instead.
  ''' </summary>
  Private Sub UpdateValueFromExpression(sender As SydadexExpression)
    UpdateValueFromExpression()
  End Sub

  ''' <summary>
  ''' Removing before adding leaves exactly one subscription even when OnExpresionChanged already
  ''' attached it, then refreshes Value in case the expression changed while the control was
  ''' unloaded.
  ''' </summary>
  Private Sub CampoSydadexExpression_Loaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Loaded
    If Expresion IsNot Nothing Then
      RemoveHandler Expresion.ExpressionChanged, AddressOf UpdateValueFromExpression
      AddHandler Expresion.ExpressionChanged, AddressOf UpdateValueFromExpression
      UpdateValueFromExpression()
    End If
  End Sub

  ''' <summary>
  ''' While unloaded the expression stops updating this control, and its event no longer holds a
  ''' reference to the control's handler.
  ''' </summary>
  Private Sub CampoSydadexExpression_Unloaded(sender As Object, e As RoutedEventArgs) Handles MyBase.Unloaded
    If Expresion IsNot Nothing Then
      RemoveHandler Expresion.ExpressionChanged, AddressOf UpdateValueFromExpression
    End If
  End Sub

  ''' <summary>
  ''' True only while UpdateValueFromExpression runs; OnValueChanged reads it to break the
  ''' Value-Expresion cycle.
  ''' </summary>
  Private _IsChangingValue As Boolean

  ''' <summary>
  ''' With no expression, Value becomes Nothing and the field counts as constant; otherwise
  ''' ActualIsConstant is set before Value, so anything reacting to the Value change already sees
  ''' the matching flag.
  ''' </summary>
  Private Sub UpdateValueFromExpression()
    _IsChangingValue = True
    If Expresion Is Nothing Then
      Value = Nothing
      ActualIsConstant = True
    Else
      ActualIsConstant = Expresion.IsConstant
      Value = Expresion.Value
    End If
    _IsChangingValue = False
  End Sub

#End Region

#Region "Botones cuando es un Campo"

  Public Property IsLOVButtonVisible As Object
    Get
      Return GetValue(IsLOVButtonVisibleProperty)
    End Get
    Set(value As Object)
      SetValue(IsLOVButtonVisibleProperty, value)
    End Set
  End Property

  Private _SeleccionarValoresCommand As New Comando(AddressOf SeleccionarValores)

  Public ReadOnly Property SeleccionarValoresCommand As Comando
    Get
      Return _SeleccionarValoresCommand
    End Get
  End Property

  ''' <summary>
  ''' Opens the list-of-values panel for Objeto, passing the current value as a one-element array;
  ''' on confirmation the first selected value, or Nothing when none is chosen, becomes Value.
  ''' </summary>
  Private Sub SeleccionarValores()
    Dim panel As New PanelSeleccionarValoresLOV(Objeto, {Value})
    If VentanaBase.MostrarVentana(panel) Then
      Value = panel.SelectedValues.FirstOrDefault
    End If
  End Sub

  Private _ClearCommand As New Comando(AddressOf Clear)

  Public ReadOnly Property ClearCommand As Comando
    Get
      Return _ClearCommand
    End Get
  End Property

  Private Sub Clear()
    ' This goes through OnValueChanged, so an existing expression is given a null value rather
    ' than being removed.
    Value = Nothing
  End Sub

  Public Property IsFunctioButtonVisible As Object
    Get
      Return GetValue(IsFunctioButtonVisibleProperty)
    End Get
    Set(value As Object)
      SetValue(IsFunctioButtonVisibleProperty, value)
    End Set
  End Property

  Private _GenerarExpresionCommand As New Comando(AddressOf GenerarExpresion)

  Public ReadOnly Property GenerarExpresionCommand As Comando
    Get
      Return _GenerarExpresionCommand
    End Get
  End Property

  ''' <summary>
  ''' Catalogo and ParameterDependent set on the control win; each missing one falls back to the one
  ''' carried by the current expression, and stays Nothing when there is no expression.
  ''' </summary>
  Public Sub GenerarExpresion()
    Dim cat As ICommonCatalog = Me.Catalogo
    Dim paramdep As IParameterDependent = ParameterDependent
    If cat Is Nothing Then
      cat = Expresion?.Catalog
    End If
    If paramdep Is Nothing Then
      paramdep = Expresion?.ParameterDependent
    End If
    Dim ex As IExpression = PanelEditorDeExpresiones.EditarExpresion(Expresion, paramdep, cat)
    ' When the editor returns the same expression instance nothing is assigned; a different object
    ' goes through Value, so OnValueChanged puts it into the current expression or wraps it in a
    ' new one.
    If ex IsNot Expresion Then
      Value = ex
    End If
  End Sub

#End Region

  Public Property IsReadOnly As Boolean
    Get
      Return GetValue(IsReadOnlyProperty)
    End Get
    Set(value As Boolean)
      SetValue(IsReadOnlyProperty, value)
    End Set
  End Property

  Public Property ShowPopUpOnDoubleClick As Boolean
    Get
      Return GetValue(ShowPopUpOnDoubleClickProperty)
    End Get
    Set(value As Boolean)
      SetValue(ShowPopUpOnDoubleClickProperty, value)
    End Set
  End Property

  ''' <summary>
  ''' Forwards to the templated combo box; writes are ignored until the template has been applied.
  ''' </summary>
  Public Property CaretIndex As Integer
    Get
      Return ComboBoxEdit?.CaretIndex
    End Get
    Set(value As Integer)
      If ComboBoxEdit IsNot Nothing Then
        ComboBoxEdit.CaretIndex = value
      End If
    End Set
  End Property

  ''' <summary>
  ''' WithEvents lets the Handles clause on ComboBoxEdit_MouseDoubleClick attach to whichever combo
  ''' box is assigned in OnApplyTemplate.
  ''' </summary>
  Private WithEvents ComboBoxEdit As ComboBoxEdit

#End Region

  Public Overrides Sub OnApplyTemplate()
    MyBase.OnApplyTemplate()
    ' Expects a ComboBoxEdit named ComboBox in the template; focus, the popup and CaretIndex all
    ' go through this field.
    ComboBoxEdit = CType(Template.FindName("ComboBox", Me), ComboBoxEdit)
  End Sub

  Protected Overrides Sub OnGotFocus(e As RoutedEventArgs)
    MyBase.OnGotFocus(e)
    ' Moves keyboard focus from the control itself to the inner combo box.
    ComboBoxEdit.Focus()
  End Sub

  Private Sub ComboBoxEdit_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles ComboBoxEdit.MouseDoubleClick
    If ShowPopUpOnDoubleClick AndAlso Not IsReadOnly Then
      ' Marking the event handled stops it from routing further once the popup is opened.
      e.Handled = True
      AbrirPopUp()
    End If
  End Sub

  Public Sub AbrirPopUp()
    ComboBoxEdit.ShowPopup()
  End Sub

  ''' <summary>
  ''' Example: when IsNumericWithoutDecimalsType is true for the data type, the mask becomes Numeric
  ''' with "n0"; other numeric types get the Numeric mask type but keep whatever Mask was set
  ''' before; Date gets DateTime with "d"; any other type leaves both untouched. A null Objeto
  ''' resets MaskType to its default value and Mask to empty.
  ''' </summary>
  Protected Overrides Sub OnObjetoChanged(e As DependencyPropertyChangedEventArgs)
    MyBase.OnObjetoChanged(e)
    If AutoDetectMaskFromObject Then
      If e.NewValue IsNot Nothing Then
        Dim t As Type = Objeto.GetDataType
        If t.IsNumericType Then
          Me.MaskType = Editors.MaskType.Numeric
          If t.IsNumericWithoutDecimalsType Then
            Me.Mask = "n0"
          End If
        ElseIf t Is GetType(Date) Then
          Me.MaskType = Editors.MaskType.DateTime
          Me.Mask = "d"
        End If
      Else
        Me.MaskType = Nothing
        Me.Mask = String.Empty
      End If
    End If
  End Sub

  Public Property AutoDetectMaskFromObject As Boolean
    Get
      Return GetValue(AutoDetectMaskFromObjectProperty)
    End Get
    Set(value As Boolean)
      SetValue(AutoDetectMaskFromObjectProperty, value)
    End Set
  End Property

  Public Property Mask As String
    Get
      Return GetValue(MaskProperty)
    End Get
    Set(value As String)
      SetValue(MaskProperty, value)
    End Set
  End Property

  Public Property MaskType As MaskType
    Get
      Return GetValue(MaskTypeProperty)
    End Get
    Set(value As MaskType)
      SetValue(MaskTypeProperty, value)
    End Set
  End Property

  Public Property ValueType As Type
    Get
      Return GetValue(ValueTypeProperty)
    End Get
    Set(value As Type)
      SetValue(ValueTypeProperty, value)
    End Set
  End Property

#Region "ParameterDependent y Catalog"

  Public Shared ReadOnly Property ParameterDependentProperty As DependencyProperty = _
                          DependencyProperty.Register("ParameterDependent", GetType(IParameterDependent), GetType(CampoSydadexExpression))

  Public Property ParameterDependent As IParameterDependent
    Get
      Return GetValue(ParameterDependentProperty)
    End Get
    Set(value As IParameterDependent)
      SetValue(ParameterDependentProperty, value)
    End Set
  End Property

  Public Shared ReadOnly Property CatalogoProperty As DependencyProperty = _
                          DependencyProperty.Register("Catalogo", GetType(ICommonCatalog), GetType(CampoSydadexExpression))

  Public Property Catalogo As ICommonCatalog
    Get
      Return GetValue(CatalogoProperty)
    End Get
    Set(value As ICommonCatalog)
      SetValue(CatalogoProperty, value)
    End Set
  End Property

#End Region

  Shared Sub New()
    ' Overrides the defaults for this type only, so instances get a border of 1 and padding of
    ' 3,1,3,1 unless these are set explicitly.
    BorderThicknessProperty.OverrideMetadata(GetType(CampoSydadexExpression), New FrameworkPropertyMetadata(New Thickness(1)))
    PaddingProperty.OverrideMetadata(GetType(CampoSydadexExpression), New FrameworkPropertyMetadata(New Thickness(3, 1, 3, 1)))
  End Sub

  Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
    MyBase.OnMouseDoubleClick(e)
    ' A double click on a field holding a null expression drops the expression; OnExpresionChanged
    ' then sets Value to Nothing and ActualIsConstant to True, and the next Value entered creates
    ' a fresh expression.
    If Expresion IsNot Nothing AndAlso Expresion.IsNull Then
      Expresion = Nothing
    End If
  End Sub

End Class

End Namespace
