' Displays a message, with its text and message type held as dependency properties so XAML can
' bind to them. The shared constructor runs once, before the first instance is created. It loads a
' resource dictionary from the assembly's theme file and makes the entry keyed by this control's
' type the default Template for every instance.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo

Namespace Controls
Public Class ControlMessageBox
    Inherits Control

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(ControlMessageBox))
    Public Shared ReadOnly MessageTypeProperty As DependencyProperty = DependencyProperty.Register("MessageType", GetType(MessageType), GetType(ControlMessageBox))

    Shared Sub New()
        Dim mergedDict = New ResourceDictionary()
        mergedDict.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ControlMessageBoxTemplate.xaml", UriKind.Absolute)
        ' The lookup uses the control's Type as the key, so the XAML file must hold an entry keyed
        ' by that type, such as an implicit style or template.
        Control.TemplateProperty.OverrideMetadata(GetType(ControlMessageBox), New FrameworkPropertyMetadata(mergedDict(GetType(ControlMessageBox))))
    End Sub

    Public Property Text As String
        Get
            Return GetValue(TextProperty)
        End Get
        Set
            SetValue(TextProperty, Value)
        End Set
    End Property

    Public Property MessageType As MessageType
        Get
            Return GetValue(MessageTypeProperty)
        End Get
        Set
            SetValue(MessageTypeProperty, Value)
        End Set
    End Property

End Class
End Namespace
