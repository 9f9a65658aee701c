Imports System.Windows
Imports System.Windows.Controls

Namespace View

    ''' <summary>
    ''' Every property is registered without metadata, so each one defaults to Nothing until set.
    ''' </summary>
    Public Class BigButtonWithDescription
        Inherits Control

        ''' <summary>
        ''' A WPF control that exposes four dependency properties for its template to bind: a
        ''' command, an image, a caption and a description. The constructor loads a XAML resource
        ''' dictionary and assigns its control template directly, so a template is in place before
        ''' any property value arrives from markup or bindings.
        ''' </summary>
        Public Shared ReadOnly CommandProperty As DependencyProperty =
            DependencyProperty.Register("Command", GetType(System.Windows.Input.ICommand), GetType(BigButtonWithDescription))

        Public Property Command As System.Windows.Input.ICommand
            Get
                ' Reads through the dependency property system rather than a backing field, so
                ' values from bindings, styles or SetValue all come back here; CType of an unset
                ' Nothing gives Nothing.
                Return CType(GetValue(CommandProperty), System.Windows.Input.ICommand)
            End Get
            Set(ByVal value As System.Windows.Input.ICommand)
                SetValue(CommandProperty, value)
            End Set
        End Property


        Public Shared ReadOnly ImageSourceProperty As DependencyProperty =
            DependencyProperty.Register("ImageSource", GetType(System.Windows.Media.ImageSource), GetType(BigButtonWithDescription))

        Public Property ImageSource As System.Windows.Media.ImageSource
            Get
                Return CType(GetValue(ImageSourceProperty), System.Windows.Media.ImageSource)
            End Get
            Set(ByVal value As System.Windows.Media.ImageSource)
                SetValue(ImageSourceProperty, value)
            End Set
        End Property


        Public Shared ReadOnly CaptionProperty As DependencyProperty =
            DependencyProperty.Register("Caption", GetType(String), GetType(BigButtonWithDescription))

        Public Property Caption As String
            Get
                Return CStr(GetValue(CaptionProperty))
            End Get
            Set(ByVal value As String)
                SetValue(CaptionProperty, value)
            End Set
        End Property


        Public Shared ReadOnly DescriptionProperty As DependencyProperty =
            DependencyProperty.Register("Description", GetType(String), GetType(BigButtonWithDescription))

        Public Property Description As String
            Get
                Return CStr(GetValue(DescriptionProperty))
            End Get
            Set(ByVal value As String)
                SetValue(DescriptionProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Each instance loads its own ResourceDictionary from the TelviZo assembly. The template is
        ''' the entry keyed by this control's type. A missing key leaves Template as Nothing,
        ''' because DirectCast of Nothing gives Nothing.
        ''' </summary>
        Public Sub New()
            Dim resource = New ResourceDictionary()
            ' Assigning Source loads and parses the XAML at once, so a wrong path fails here in
            ' the constructor.
            resource.Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/BigButtonWithDescriptionTemplate.xaml", UriKind.Absolute)
            ' The lookup key is the Type object itself, which matches an entry keyed with x:Type
            ' in the XAML. Because Template is set as a local value, it outranks any Template
            ' setter from a Style.
            Template = DirectCast(resource(GetType(BigButtonWithDescription)), ControlTemplate)
        End Sub

    End Class

End Namespace
