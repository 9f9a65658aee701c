' Box whose Value holds an IExpression. Its button opens an expression editor panel, typed text is
' parsed back into an expression, and the text shows the expression's constant, interpolation or
' friendly form. The IsUpdatingText flag and the base IsUpdatingValueFromText flag keep the two
' directions from feeding each other. Boxes holding non-string constants or non-constant,
' non-interpolated expressions are read-only, so such values change only through the editor.
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Namespace Controls
  Public Class TextBoxIExpression
    Inherits TextBoxConBoton

    Public Shared ReadOnly EditNullOnDoubleClickProperty As System.Windows.DependencyProperty = DependencyProperty.Register("EditNullOnDoubleClick", GetType(Boolean), GetType(TextBoxIExpression), New FrameworkPropertyMetadata(True))
    Public Property EditNullOnDoubleClick As Boolean
      Get
        Return GetValue(EditNullOnDoubleClickProperty)
      End Get
      Set(value As Boolean)
        SetValue(EditNullOnDoubleClickProperty, value)
      End Set
    End Property

    Public ReadOnly Property Expression As IExpression
      Get
        ' Nothing when Value is Nothing or is not an IExpression.
        Return TryCast(Value, IExpression)
      End Get
    End Property

    Private ReadOnly OpenEditorCommand As New Comando(Sub() OpenEditor())
    Public Sub New()
      MyBase.New
      Me.ButtonCommand = OpenEditorCommand
    End Sub

    Private Sub OpenEditor()
      Dim r = Paneles.PanelEditorDeExpresiones.EditarExpresion(Expression)
      ' Assigning only a different reference avoids a change notification when the editor returns
      ' the same instance.
      If r IsNot Value Then Value = r
    End Sub

    Private IsUpdatingText As Boolean
    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
      ' Skipped while OnValueChanged writes the text, so the text shown for a value is not parsed
      ' back into a new Value.
      If Not IsUpdatingText Then
        MyBase.OnTextChanged(e)
        IsUpdatingValueFromText = True
        ' Text that looks like string interpolation becomes an interpolation expression, and any
        ' other text is serialized and converted to an expression.
        If Text.SeemsStringInterpolation Then
          Value = Text.ToStringInterpolationExpression
        Else
          Value = Text.CronoSerialize.ToExpression
        End If
        IsUpdatingValueFromText = False
      End If
    End Sub

    Protected Overrides Sub OnValueChanged(e As DependencyPropertyChangedEventArgs)
      IsUpdatingText = True
      MyBase.OnValueChanged(e)
      IsUpdatingText = False
      ' Example: a constant 5 makes the box read-only. A constant "abc", a constant Nothing, an
      ' interpolation or no expression leave it editable.
      IsReadOnly = Expression IsNot Nothing AndAlso Not Expression.IsStringInterpolation AndAlso (Not Expression.IsConstant OrElse Expression.ConstantValue IsNot Nothing AndAlso Not TypeOf Expression.ConstantValue Is String)
    End Sub

    Protected Overrides Function TextoDelValue() As String
      If Value Is Nothing Then Return String.Empty
      ' A value that is not an expression throws instead of being shown.
      If Not TypeOf Value Is IExpression Then Throw New CronoException(String.Format(Literals.NotAllowedValueInParameter, "TextBoxIExpression"))
      If Expression.IsConstant AndAlso Expression.ConstantValue IsNot Nothing Then Return Expression.ConstantValue.ToString
      If Expression.IsStringInterpolation() Then Return Expression.StringInterpolation
      Return Expression.ToFriendlyString
    End Function

    Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
      MyBase.OnMouseDoubleClick(e)
      ' Emptying the text runs OnTextChanged, which parses the empty text into a new Value.
      If EditNullOnDoubleClick AndAlso Value IsNot Nothing AndAlso Expression.IsNull Then Text = String.Empty
    End Sub

  End Class
End Namespace
