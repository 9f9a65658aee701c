' Templated control that exposes text, an image source and an image size as dependency properties
' for its template to use, while child content written in XAML goes into the inlines of the
' template's TextBlock named PART_TextBlock. The shared constructor sets the default template
' before any instance exists. Each instance applies that template in its own constructor, so the
' TextBlock is found before content is added.
Imports System.ComponentModel
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows
Imports System.Windows.Markup
Imports System.Windows.Media

Namespace Controls

    ''' <summary>
    ''' XAML child content is added to Inlines, which is Nothing until a template containing
    ''' PART_TextBlock has been applied.
    ''' </summary>
    <ContentProperty("Inlines")>
    Public Class AnotacionConImagen : Inherits Control

#Region " declaraciones "

    'contenedor del texto
    Private _PART_TextBlock As System.Windows.Controls.TextBlock

    Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register(NameOf(Text), GetType(String), GetType(AnotacionConImagen))

    ''' <summary>
    ''' The default image is loaded once, when this metadata is built, and every instance without
    ''' its own value shares it.
    ''' </summary>
    Public Shared ReadOnly ImageSourceProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(ImageSource), GetType(ImageSource), GetType(AnotacionConImagen), New FrameworkPropertyMetadata(DXFunctions.CargarImagenDevExpress("support", "Info_32x32.png")))

    ''' <summary>
    ''' The default is written as 32R because a dependency property's default must match its
    ''' registered type, Double.
    ''' </summary>
    Public Shared ReadOnly ImageSizeProperty As DependencyProperty =
        DependencyProperty.Register(NameOf(ImageSize), GetType(Double), GetType(AnotacionConImagen), New FrameworkPropertyMetadata(32R))

    ''' <summary>
    ''' The default template is looked up by type in a resource dictionary inside the DorsaVel
    ''' assembly. It applies unless Template is set on the instance.
    ''' </summary>
    Shared Sub New()
        Dim dr As New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/AnotacionConImagenTemplate.xaml", UriKind.Absolute)}
        TemplateProperty.OverrideMetadata(GetType(AnotacionConImagen), New FrameworkPropertyMetadata(dr(GetType(AnotacionConImagen))))
    End Sub

#End Region

    ' Desarrolla la propiedad para poder invocar y se desencadene el evento de asignación
    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Set(value As String)
            SetValue(TextProperty, value)
        End Set
    End Property

    Public Property ImageSource As ImageSource
        Get
            Return CType(GetValue(ImageSourceProperty), ImageSource)
        End Get
        Set(value As ImageSource)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property

    Public Property ImageSize As Double
        Get
            Return CDbl(GetValue(ImageSizeProperty))
        End Get
        Set(value As Double)
            SetValue(ImageSizeProperty, value)
        End Set
    End Property

    <DesignerSerializationVisibility(DesignerSerializationVisibility.Content)>
    Public ReadOnly Property Inlines As Documents.InlineCollection
        Get
            Return _PART_TextBlock?.Inlines
        End Get
    End Property

    Public Sub New()
        ApplyTemplate()
    End Sub

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        ' FindName searches only the elements this control's template created, and the cast throws
        ' if the element found is not a TextBlock.
        _PART_TextBlock = CType(Template.FindName("PART_TextBlock", Me), System.Windows.Controls.TextBlock)
    End Sub

End Class

End Namespace
