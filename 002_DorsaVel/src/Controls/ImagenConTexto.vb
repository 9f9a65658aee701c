' A WPF control that pairs a text with an image, exposing the text, image source, size,
' visibility, opacity, orientation and a KeepImageSpace flag as dependency properties. It holds no
' logic of its own: none of the properties registers a change callback, so any effect comes from
' what the template binds to them. That template is loaded from a resource dictionary in the
' shared constructor.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media

Namespace Controls
Public Class ImagenConTexto
	Inherits Control

	Public Sub New()
	End Sub

	Shared Sub New()
		' Runs once for the type; the entry stored under the ImagenConTexto type key becomes the
		' default Template for every instance.
		Dim TemplateUri As New Uri("pack://application:,,,/DorsaVel;component/Themes/ImagenConTextoTemplate.xaml", UriKind.Absolute)
		Dim GenericThemeStyle As New ResourceDictionary() With {.Source = TemplateUri}
		TemplateProperty.OverrideMetadata(GetType(ImagenConTexto), New FrameworkPropertyMetadata(GenericThemeStyle(GetType(ImagenConTexto))))
	End Sub

	''' <summary>
	''' Registered without metadata, so Text starts as Nothing.
	''' </summary>
	Public Shared ReadOnly TextProperty As DependencyProperty = DependencyProperty.Register("Text", GetType(String), GetType(ImagenConTexto))
	Public Property Text As String
		Get
			Return GetValue(TextProperty)
		End Get
		Set(value As String)
			SetValue(TextProperty, value)
		End Set
	End Property

	Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.Register("ImageSource", GetType(ImageSource), GetType(ImagenConTexto))
	Public Property ImageSource As ImageSource
		Get
			Return DirectCast(GetValue(ImageSourceProperty), ImageSource)
		End Get
		Set(value As ImageSource)
			SetValue(ImageSourceProperty, value)
		End Set
	End Property

	''' <summary>
	''' Defaults to positive infinity instead of a fixed size such as ImagePicker's 32, so no finite
	''' size is given until one is set.
	''' </summary>
	Public Shared ReadOnly ImageSizeProperty As DependencyProperty = DependencyProperty.Register("ImageSize", GetType(Double), GetType(ImagenConTexto), New FrameworkPropertyMetadata(Double.PositiveInfinity))
	Public Property ImageSize As Double
		Get
			Return GetValue(ImageSizeProperty)
		End Get
		Set(value As Double)
			SetValue(ImageSizeProperty, value)
		End Set
	End Property

	Public Shared ReadOnly ImageVisibilityProperty As DependencyProperty = DependencyProperty.Register("ImageVisibility", GetType(Visibility), GetType(ImagenConTexto), New FrameworkPropertyMetadata(Visibility.Visible))
	Public Property ImageVisibility() As Visibility
		Get
			Return GetValue(ImageVisibilityProperty)
		End Get
		Set(ByVal value As Visibility)
			SetValue(ImageVisibilityProperty, value)
		End Set
	End Property

	''' <summary>
	''' The default of 1 is fully opaque; values between 0 and 1 fade the image.
	''' </summary>
	Public Shared ReadOnly ImageOpacityProperty As DependencyProperty = DependencyProperty.Register("ImageOpacity", GetType(Double), GetType(ImagenConTexto), New FrameworkPropertyMetadata(1R))
	Public Property ImageOpacity As Double
		Get
			Return GetValue(ImageOpacityProperty)
		End Get
		Set(value As Double)
			SetValue(ImageOpacityProperty, value)
		End Set
	End Property

	Public Shared ReadOnly OrientationProperty As DependencyProperty = DependencyProperty.Register("Orientation", GetType(Orientation), GetType(ImagenConTexto), New FrameworkPropertyMetadata(Orientation.Horizontal))
	Public Property Orientation() As Orientation
		Get
			Return GetValue(OrientationProperty)
		End Get
		Set(value As Orientation)
			SetValue(OrientationProperty, value)
		End Set
	End Property

	''' <summary>
	''' Registered without metadata, so it defaults to False.
	''' </summary>
	Public Shared ReadOnly KeepImageSpaceProperty As DependencyProperty = DependencyProperty.Register("KeepImageSpace", GetType(Boolean), GetType(ImagenConTexto))
	Public Property KeepImageSpace As Boolean
		Get
			Return GetValue(KeepImageSpaceProperty)
		End Get
		Set(value As Boolean)
			SetValue(KeepImageSpaceProperty, value)
		End Set
	End Property
End Class
End Namespace
