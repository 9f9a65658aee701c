' Text box that binds two-way to any object in Value and shows it as text. The text comes from
' DisplayConverter if set, otherwise from the public property named by DisplayMemberPath,
' otherwise from ToString. Changing Value or any of the three display properties rebuilds the text
' through the overridable OnValueChanged and TextoDelValue. The two protected flags mark which
' direction an update is flowing, so subclasses that parse text back into Value avoid loops.
Namespace Controls
  Public Class TextBoxValue
    Inherits TextBox

    Protected IsUpdatingTextFromValue As Boolean
    Protected IsUpdatingValueFromText As Boolean

    Public Shared ReadOnly ValueProperty As DependencyProperty = DependencyProperty.Register("Value", GetType(Object), GetType(TextBoxValue), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf ValueChanged))
    Public Shared ReadOnly DisplayMemberPathProperty As DependencyProperty = DependencyProperty.Register("DisplayMemberPath", GetType(String), GetType(TextBoxValue), New FrameworkPropertyMetadata(Nothing, AddressOf ValueChanged))
    Public Shared ReadOnly DisplayConverterProperty As DependencyProperty = DependencyProperty.Register("DisplayConverter", GetType(System.Windows.Data.IValueConverter), GetType(TextBoxValue), New FrameworkPropertyMetadata(Nothing, AddressOf ValueChanged))
    Public Shared ReadOnly DisplayConverterParameterProperty As DependencyProperty = DependencyProperty.Register("DisplayConverterParameter", GetType(Object), GetType(TextBoxValue), New FrameworkPropertyMetadata(Nothing, AddressOf ValueChanged))

    ''' <summary>
    ''' Shared by all four properties, so a new converter, converter parameter or member path
    ''' re-renders the current value just as a new Value does.
    ''' </summary>
    Protected Shared Sub ValueChanged(tb As TextBoxValue, e As DependencyPropertyChangedEventArgs)
      tb.OnValueChanged(e)
    End Sub

    Protected Overridable Sub OnValueChanged(e As DependencyPropertyChangedEventArgs)
      ' A value that came from the text is not written back into Text, which would replace what
      ' the user is typing.
      If Not IsUpdatingValueFromText Then
        IsUpdatingTextFromValue = True
        ' IsUpdatingTextFromValue is True only during this assignment, so a TextChanged override
        ' can tell a value-driven text change from user typing.
        If Value Is Nothing Then Text = String.Empty Else Text = TextoDelValue()
        IsUpdatingTextFromValue = False
      End If
    End Sub

    Public Property Value As Object
      Get
        Return GetValue(ValueProperty)
      End Get
      Set(value As Object)
        SetValue(ValueProperty, value)
      End Set
    End Property

    Public Property DisplayMemberPath As String
      Get
        Return GetValue(DisplayMemberPathProperty)
      End Get
      Set(value As String)
        SetValue(DisplayMemberPathProperty, value)
      End Set
    End Property

    Public Property DisplayConverter As System.Windows.Data.IValueConverter
      Get
        Return GetValue(DisplayConverterProperty)
      End Get
      Set(value As System.Windows.Data.IValueConverter)
        SetValue(DisplayConverterProperty, value)
      End Set
    End Property

    Public Property DisplayConverterParameter As Object
      Get
        Return GetValue(DisplayConverterParameterProperty)
      End Get
      Set(value As Object)
        SetValue(DisplayConverterParameterProperty, value)
      End Set
    End Property

    Protected Overridable Function TextoDelValue() As String
      If Value Is Nothing Then
        Return String.Empty
      ElseIf DisplayConverter IsNot Nothing Then
        ' The converter takes precedence over DisplayMemberPath and receives the converter
        ' parameter and the current culture.
        Return DisplayConverter.Convert(Value, GetType(String), DisplayConverterParameter, Globalization.CultureInfo.CurrentCulture)
      Else
        If String.IsNullOrEmpty(DisplayMemberPath) Then
          Return Value.ToString()
        Else
          ' Example: with DisplayMemberPath "Code" and a value whose Code is 42, the text is "42".
          ' A missing public property gives Nothing, and so does a property holding Nothing.
          Dim p = Value.GetType().GetProperty(DisplayMemberPath)
          If p IsNot Nothing Then
            Dim v = p.GetMethod.Invoke(Value, Nothing)
            If TypeOf v Is IConvertible Then Return CStr(v)
            Return If(v Is Nothing, Nothing, v.ToString())
          Else
            Return Nothing
          End If
        End If
      End If
    End Function

  End Class
End Namespace
