' Text box that extends the Value-bound box with a template loaded at construction from a XAML
' resource dictionary keyed by this type. It adds dependency properties for an action button,
' custom buttons, a clear button, an error flag and a label. The action runs through
' ButtonCommand, either from the button or from Enter when ButtonIsDefault is set. A menu in
' ButtonPopupMenu replaces that command at template time with one that opens the menu. A built-in
' clear command empties Value first and then Text, and its CanExecute is refreshed after every
' value or text change.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows.Automation.Peers
Imports Crono.Sql
Imports DevExpress.Utils
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Editors

Namespace Controls
  Public Class TextBoxConBoton
    Inherits TextBoxValue

    Public Shared ReadOnly ButtonIsDefaultProperty As DependencyProperty = DependencyProperty.Register("ButtonIsDefault", GetType(Boolean), GetType(TextBoxConBoton))
    Public Shared ReadOnly ButtonCommandProperty As DependencyProperty = DependencyProperty.Register("ButtonCommand", GetType(Input.ICommand), GetType(TextBoxConBoton))
    Public Shared ReadOnly ButtonCommandParameterProperty As DependencyProperty = DependencyProperty.Register("ButtonCommandParameter", GetType(Object), GetType(TextBoxConBoton))
    ''' <summary>
    ''' The default image is loaded once, when the type's metadata is created, and is shared by
    ''' every instance that does not set its own.
    ''' </summary>
    Public Shared ReadOnly ButtonImageSourceProperty As DependencyProperty = DependencyProperty.Register("ButtonImageSource", GetType(ImageSource), GetType(TextBoxConBoton), New FrameworkPropertyMetadata(Recursos.BitmapImage("/Resources/img/16x16/pencil.png")))
    ''' <summary>
    ''' Defaults to True, so the button is enabled unless told otherwise.
    ''' </summary>
    Public Shared ReadOnly IsButtonEnabledProperty As DependencyProperty = DependencyProperty.Register("IsButtonEnabled", GetType(Boolean), GetType(TextBoxConBoton), New PropertyMetadata(True))
    Public Shared ReadOnly CustomButtonsProperty As DependencyProperty = DependencyProperty.Register("CustomButtons", GetType(ObservableCollection(Of Button)), GetType(TextBoxConBoton))
    Public Shared ReadOnly ShowClearValueButtonProperty As DependencyProperty = DependencyProperty.Register("ShowClearValueButton", GetType(Boolean), GetType(TextBoxConBoton))
    Public Shared ReadOnly ClearValueCommandProperty As DependencyProperty = DependencyProperty.Register("ClearValueCommand", GetType(Input.ICommand), GetType(TextBoxConBoton))
    Public Shared ReadOnly ButtonPopupMenuProperty As DependencyProperty = DependencyProperty.Register("ButtonPopupMenu", GetType(PopupMenu), GetType(TextBoxConBoton))

    Public Shared ReadOnly HasErrorProperty As DependencyProperty = DependencyProperty.Register("HasError", GetType(Boolean), GetType(TextBoxConBoton))

    ''' <summary>
    ''' The caption the template shows before the box; none while Nothing.
    ''' </summary>
    Public Shared ReadOnly LabelProperty As DependencyProperty = DependencyProperty.Register("Label", GetType(String), GetType(TextBoxConBoton))

    Public Property Label As String
      Get
        Return GetValue(LabelProperty)
      End Get
      Set(value As String)
        SetValue(LabelProperty, value)
      End Set
    End Property

    Public Sub New()
      MyBase.New

      ' Created per instance in the constructor rather than as a metadata default, since a
      ' metadata default object would be one collection shared by every TextBoxConBoton.
      CustomButtons = New ObservableCollection(Of Button)

      Dim resourceDictionary As ResourceDictionary = New ResourceDictionary()
      resourceDictionary.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/TextBoxConBotonTemplate.xaml", UriKind.Absolute)
      ' The template is looked up in the dictionary under the type key, and the pack URI requires
      ' the DorsaVel assembly to contain that XAML.
      Template = resourceDictionary(GetType(TextBoxConBoton))

      ' SetCurrentValue sets the default without replacing the value source, so a binding or local
      ' value given later in XAML still takes precedence. The field initializer has already run by
      ' this point, because VB runs instance field initializers right after MyBase.New.
      SetCurrentValue(ClearValueCommandProperty, DefaultClearValueCommand)
    End Sub

    Public Property ButtonIsDefault As Boolean
      Get
        Return GetValue(ButtonIsDefaultProperty)
      End Get
      Set(value As Boolean)
        SetValue(ButtonIsDefaultProperty, value)
      End Set
    End Property

    Public Property ButtonCommand As Input.ICommand
      Get
        Return GetValue(ButtonCommandProperty)
      End Get
      Set(value As Input.ICommand)
        SetValue(ButtonCommandProperty, value)
      End Set
    End Property

    Public Property ButtonCommandParameter As Object
      Get
        Return GetValue(ButtonCommandParameterProperty)
      End Get
      Set(value As Object)
        SetValue(ButtonCommandParameterProperty, value)
      End Set
    End Property

    Public Property ButtonImageSource As ImageSource
      Get
        Return GetValue(ButtonImageSourceProperty)
      End Get
      Set(value As ImageSource)
        SetValue(ButtonImageSourceProperty, value)
      End Set
    End Property

    Public Property IsButtonEnabled As Boolean
      Get
        Return GetValue(IsButtonEnabledProperty)
      End Get
      Set(value As Boolean)
        SetValue(IsButtonEnabledProperty, value)
      End Set
    End Property

    Public Property CustomButtons As ObservableCollection(Of Button)
      Get
        Return GetValue(CustomButtonsProperty)
      End Get
      Set(value As ObservableCollection(Of Button))
        SetValue(CustomButtonsProperty, value)
      End Set
    End Property

    Public Property ShowClearValueButton As Boolean
      Get
        Return GetValue(ShowClearValueButtonProperty)
      End Get
      Set(value As Boolean)
        SetValue(ShowClearValueButtonProperty, value)
      End Set
    End Property

    Public Property ClearValueCommand As Input.ICommand
      Get
        Return GetValue(ClearValueCommandProperty)
      End Get
      Set(value As Input.ICommand)
        SetValue(ClearValueCommandProperty, value)
      End Set
    End Property

    Public Property ButtonPopupMenu As PopupMenu
      Get
        Return GetValue(ButtonPopupMenuProperty)
      End Get
      Set(value As PopupMenu)
        SetValue(ButtonPopupMenuProperty, value)
      End Set
    End Property

    Public Property HasError As Boolean
      Get
        Return GetValue(HasErrorProperty)
      End Get
      Set(value As Boolean)
        SetValue(HasErrorProperty, value)
      End Set
    End Property

    ''' <summary>
    ''' Can execute while there is a value or any text. Each instance gets its own command, whose
    ''' closures refer to that instance.
    ''' </summary>
    Private ReadOnly _DefaultClearValueCommand As Comando = New Comando(Sub() ClearBox(), Function(a) Value IsNot Nothing OrElse Text.IsNotNullOrEmpty)

    Public ReadOnly Property DefaultClearValueCommand As Comando
      Get
        Return _DefaultClearValueCommand
      End Get
    End Property

    Public Overrides Sub OnApplyTemplate()
      MyBase.OnApplyTemplate()
      If ButtonPopupMenu IsNot Nothing Then
        ' Any ButtonCommand set before the template is applied is replaced, so with a popup menu
        ' the button only opens the menu.
        Me.ButtonCommand = New Comando(Sub() ButtonPopupMenu.IsOpen = True)
        ButtonPopupMenu.Placement = Primitives.PlacementMode.Bottom
        ' The menu is also attached as the DevExpress context menu of the template part named
        ' PART_Button.
        BarManager.SetDXContextMenu((Me.FindTemplateElement(Of Button)("PART_Button")), ButtonPopupMenu)
      End If
    End Sub

    Protected Overrides Sub OnPreviewKeyDown(e As KeyEventArgs)
      MyBase.OnPreviewKeyDown(e)

      ' Enter is marked handled whenever ButtonIsDefault is set, even when ButtonCommand is
      ' Nothing, so it never reaches later handlers. The command runs with a Nothing parameter,
      ' not with ButtonCommandParameter, and without checking CanExecute.
      If e.Key = Key.Enter AndAlso ButtonIsDefault Then
        e.Handled = True
        If ButtonCommand IsNot Nothing Then
          ButtonCommand.Execute(Nothing)
        End If
      End If
    End Sub

    Protected Overrides Sub OnValueChanged(e As DependencyPropertyChangedEventArgs)
      MyBase.OnValueChanged(e)
      ' Raised here and in OnTextChanged so that the clear command's enabled state follows both
      ' kinds of change.
      DefaultClearValueCommand.RaiseCanExecuteChanged()
    End Sub

    Protected Overrides Sub OnTextChanged(e As TextChangedEventArgs)
      MyBase.OnTextChanged(e)
      DefaultClearValueCommand.RaiseCanExecuteChanged()
    End Sub

    ''' <summary>
    ''' Clears in two steps. When a value is present, setting Value to Nothing also empties the text
    ''' through TextBoxValue. Only when Value is already Nothing but text remains is the text
    ''' cleared directly. Example: Value 5 shown as "5" needs one call, and so does Value Nothing
    ''' with "ab" typed.
    ''' </summary>
    Private Sub ClearBox()
      If Value IsNot Nothing Then
        Value = Nothing
      ElseIf Text.IsNotNullOrEmpty Then
        Text = Nothing
      End If
    End Sub

  End Class
End Namespace
