' Stand-in for the NotNull XAML library (Control.AllowNull): the list of properties of a control that may be null, kept as an attached value.
Imports System.Windows
Imports System.Windows.Markup

<Assembly: XmlnsDefinition("http://lanvelix.com/NotNull", "Lanvelix.NotNull")>

Namespace Lanvelix.NotNull
  Public NotInheritable Class Control
    Public Shared ReadOnly AllowNullProperty As DependencyProperty = DependencyProperty.RegisterAttached("AllowNull", GetType(String), GetType(Control), New FrameworkPropertyMetadata(Nothing))
    Public Shared Function GetAllowNull(element As DependencyObject) As String
      Return element.GetValue(AllowNullProperty)
    End Function
    Public Shared Sub SetAllowNull(element As DependencyObject, value As String)
      element.SetValue(AllowNullProperty, value)
    End Sub
  End Class
End Namespace
