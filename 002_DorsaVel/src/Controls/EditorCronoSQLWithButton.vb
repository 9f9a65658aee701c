' Combines an EditorCronoSQL from a XAML template with a button, described by dependency
' properties: its command, parameter, image (a pencil icon by default), and whether it is enabled
' and visible, plus a Text property. The shared constructor makes the template from a resource
' dictionary the default for this type. OnApplyTemplate finds the editor part and pushes the
' stored IsReadOnly value into it, so a value set before the template exists still takes effect.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Controls
  Public Class EditorCronoSQLWithButton
    Inherits Control

    ''' <summary>
    ''' The command and parameter have no default metadata, so they start as Nothing.
    ''' </summary>
    Public Shared ReadOnly ButtonCommandProperty As DependencyProperty = DependencyProperty.Register("ButtonCommand", GetType(Input.ICommand), GetType(EditorCronoSQLWithButton))
    Public Shared ReadOnly ButtonCommandParameterProperty As DependencyProperty = DependencyProperty.Register("ButtonCommandParameter", GetType(Object), GetType(EditorCronoSQLWithButton))
    ''' <summary>
    ''' The default image is created once, in the property metadata, and shared by every instance
    ''' that does not set its own.
    ''' </summary>
    Public Shared ReadOnly ButtonImageSourceProperty As DependencyProperty = DependencyProperty.Register("ButtonImageSource", GetType(ImageSource), GetType(EditorCronoSQLWithButton), New FrameworkPropertyMetadata(Recursos.BitmapImage("/Resources/img/16x16/pencil.png")))
    Public Shared ReadOnly IsButtonEnabledProperty As DependencyProperty = DependencyProperty.Register("IsButtonEnabled", GetType(Boolean), GetType(EditorCronoSQLWithButton), New FrameworkPropertyMetadata(True))
    Public Shared ReadOnly IsButtonVisibleProperty As DependencyProperty = DependencyProperty.Register("IsButtonVisible", GetType(Boolean), GetType(EditorCronoSQLWithButton), New FrameworkPropertyMetadata(True))
    ''' <summary>
    ''' Text starts as an empty string rather than Nothing.
    ''' </summary>
    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(EditorCronoSQLWithButton), New FrameworkPropertyMetadata(String.Empty))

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

    Public Property IsButtonVisible As Boolean
      Get
        Return GetValue(IsButtonVisibleProperty)
      End Get
      Set(value As Boolean)
        SetValue(IsButtonVisibleProperty, value)
      End Set
    End Property

    Public Property Text As String
      Get
        Return GetValue(TextProperty)
      End Get
      Set(value As String)
        SetValue(TextProperty, value)
      End Set
    End Property

    Private _IsReadOnly As Boolean

    ''' <summary>
    ''' A plain CLR property backed by a field, not a dependency property, so it cannot be the
    ''' target of a binding or a style setter.
    ''' </summary>
    Public Property IsReadOnly As Boolean
      Get
        Return _IsReadOnly
      End Get
      Set(value As Boolean)
        ' Before the template is applied there is no editor; the value is stored and copied in
        ' OnApplyTemplate.
        If _Editor IsNot Nothing Then
          _Editor.ReadOnly = value
        End If
        _IsReadOnly = value
      End Set
    End Property

    ''' <summary>
    ''' Nothing until OnApplyTemplate runs; derived classes can reach it because it is Protected.
    ''' </summary>
    Protected _Editor As EditorCronoSQL

    Shared Sub New()
      ' The template is looked up in the dictionary with this control's type as the key.
      Dim themeDict As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/EditorCronoSQLWithButtonTemplate.xaml", UriKind.Absolute)}
      TemplateProperty.OverrideMetadata(GetType(EditorCronoSQLWithButton), New FrameworkPropertyMetadata(themeDict(GetType(EditorCronoSQLWithButton))))
    End Sub

    Public Overrides Sub OnApplyTemplate()
      MyBase.OnApplyTemplate()
      ' Looks up the part named PART_Editor in the applied template.
      _Editor = Me.FindTemplateElement(Of EditorCronoSQL)("PART_Editor")
      _Editor.ReadOnly = _IsReadOnly
    End Sub

  End Class
End Namespace
