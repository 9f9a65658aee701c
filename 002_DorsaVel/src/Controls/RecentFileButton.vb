' Shows a recent-file entry as a templated control that builds the binding for its own image. The
' static constructor installs a default template from a XAML resource. Once the template is
' applied, OnApplyTemplate finds PART_Image and UpdateImage binds its Source. The Source comes
' from a member of RecentFile or from the Image property, optionally through ImageConverter.
' Changes to ImageMember or ImageConverter rebuild that binding, and the open and delete commands
' are exposed for the template to bind to.
Imports System.Windows.Markup
Imports System.Windows.Data
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Crono.Sql

Namespace Controls

Public Class RecentFileButton
    Inherits Control

#Region "Constructors"

    ''' <summary>
    ''' Runs once for the type, before any instance exists: loads the theme dictionary from the
    ''' application's pack URI and makes the entry keyed by this control's type the default Template
    ''' for every RecentFileButton.
    ''' </summary>
    Shared Sub New()

        'You can add a Style on this control from your application
        Dim dic As New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/RecentFileButtonTemplate.xaml", UriKind.Absolute)
        }

        TemplateProperty.OverrideMetadata(GetType(RecentFileButton), New FrameworkPropertyMetadata(dic(GetType(RecentFileButton))))
    End Sub

#End Region

#Region "Named Controls"

    ''' <summary>
    ''' Set only by OnApplyTemplate and stays Nothing until a template has been applied, so
    ''' UpdateImage does nothing before then.
    ''' </summary>
    Private ImageControl As Image

#End Region

#Region "Dependency Properties"

    ''' <summary>
    ''' Fallback image source, used only when ImageMember is empty.
    ''' </summary>
    Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(ImageSource), GetType(RecentFileButton))

    Public Property Image As ImageSource
        Get
            Return GetValue(ImageProperty)
        End Get
        Set(ByVal value As ImageSource)
            SetValue(ImageProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Names a member of RecentFile that supplies the image; a change rebuilds the image binding.
    ''' </summary>
    Public Shared ReadOnly ImageMemberProperty As DependencyProperty =
        DependencyProperty.Register("ImageMember", GetType(String), GetType(RecentFileButton), New FrameworkPropertyMetadata(AddressOf OnImageMemberPropertyChanged))
    Public Property ImageMember As String
        Get
            Return CType(GetValue(ImageMemberProperty), String)
        End Get
        Set(ByVal value As String)
            SetValue(ImageMemberProperty, value)
        End Set
    End Property
    Private Shared Sub OnImageMemberPropertyChanged(rfb As RecentFileButton, e As DependencyPropertyChangedEventArgs)
        rfb.UpdateImage()
    End Sub

    ''' <summary>
    ''' Shares the ImageMember callback, so swapping the converter also rebuilds the binding.
    ''' </summary>
    Public Shared ReadOnly ImageConverterProperty As DependencyProperty =
        DependencyProperty.Register("ImageConverter", GetType(IValueConverter), GetType(RecentFileButton), New FrameworkPropertyMetadata(AddressOf OnImageMemberPropertyChanged))
    Public Property ImageConverter As IValueConverter
        Get
            Return CType(GetValue(ImageConverterProperty), IValueConverter)
        End Get
        Set(ByVal value As IValueConverter)
            SetValue(ImageConverterProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' The image binding path starts at RecentFile with this control as source, so assigning a new
    ''' RecentFile updates the image through the binding without a callback.
    ''' </summary>
    Public Shared ReadOnly RecentFileProperty As DependencyProperty =
        DependencyProperty.Register("RecentFile", GetType(Common.RecentFile), GetType(RecentFileButton))
    Public Property RecentFile As Common.RecentFile
        Get
            Return CType(GetValue(RecentFileProperty), Common.RecentFile)
        End Get
        Set(ByVal value As Common.RecentFile)
            SetValue(RecentFileProperty, value)
        End Set
    End Property

    Public Shared ReadOnly OpenCommandProperty As DependencyProperty =
        DependencyProperty.Register("OpenCommand", GetType(Input.ICommand), GetType(RecentFileButton))
    Public Property OpenCommand As Input.ICommand
        Get
            Return CType(GetValue(OpenCommandProperty), Input.ICommand)
        End Get
        Set(ByVal value As Input.ICommand)
            SetValue(OpenCommandProperty, value)
        End Set
    End Property

    Public Shared ReadOnly DeleteCommandProperty As DependencyProperty =
        DependencyProperty.Register("DeleteCommand", GetType(Input.ICommand), GetType(RecentFileButton))
    Public Property DeleteCommand As Input.ICommand
        Get
            Return CType(GetValue(DeleteCommandProperty), Input.ICommand)
        End Get
        Set(ByVal value As Input.ICommand)
            SetValue(DeleteCommandProperty, value)
        End Set
    End Property

#End Region

#Region "Template Methods"

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ImageControl = Me.FindTemplateElement(Of Image)("PART_Image")

        ' Binds here as well because ImageMember or ImageConverter may have been set before the
        ' template existed, when UpdateImage returned early.
        UpdateImage()
    End Sub

#End Region

    Private Sub UpdateImage()
        If ImageControl Is Nothing Then Exit Sub

        Dim b As Binding = Nothing

        ' Example: ImageMember "Icon" gives the path RecentFile.Icon, while an empty ImageMember
        ' falls back to the Image property.
        If ImageMember.NotIsNullOrEmpty Then
            b = New Binding($"RecentFile.{ImageMember}")
        Else
            b = New Binding("Image")
        End If

        If ImageConverter IsNot Nothing Then
            b.Converter = ImageConverter
        End If

        ' The source is the control itself, not its DataContext, so both paths resolve against the
        ' control's own dependency properties.
        b.Source = Me

        ' Replaces any binding set on the image Source by an earlier call.
        ImageControl.SetBinding(System.Windows.Controls.Image.SourceProperty, b)
    End Sub

End Class

End Namespace
