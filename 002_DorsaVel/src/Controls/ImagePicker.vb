' A WPF control that lets the user pick an image file through a file dialog and exposes the result
' as its Image property, with ImageSize defaulting to 32. Its visual template comes from a
' resource dictionary loaded in the shared constructor, and ShowImageSelectionDialogCommand runs
' the dialog.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql

Namespace Controls
Public Class ImagePicker
    Inherits Control

    Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(System.Windows.Media.Imaging.BitmapImage), GetType(ImagePicker))
    Public Property Image As System.Windows.Media.ImageSource
        Get
            Return GetValue(ImageProperty)
        End Get
        Set(value As System.Windows.Media.ImageSource)
            SetValue(ImageProperty, value)
        End Set
    End Property

    Public Shared ReadOnly ImageSizeProperty As DependencyProperty = DependencyProperty.Register("ImageSize", GetType(Double), GetType(ImagePicker), New FrameworkPropertyMetadata(32R))
    Public Property ImageSize As Double
        Get
            Return GetValue(ImageSizeProperty)
        End Get
        Set(value As Double)
            SetValue(ImageSizeProperty, value)
        End Set
    End Property
    Public ReadOnly Property ShowImageSelectionDialogCommand As New Comando(Sub() ShowImageSelectionDialog())

    Shared Sub New()
        ' Runs once for the type; the dictionary entry stored under the ImagePicker type key
        ' becomes the default Template of every instance.
        Dim TemplateUri As New Uri("pack://application:,,,/DorsaVel;component/Themes/ImagePickerTemplate.xaml", UriKind.Absolute)
        Dim GenericThemeStyle As New ResourceDictionary() With {.Source = TemplateUri}
        TemplateProperty.OverrideMetadata(GetType(ImagePicker), New FrameworkPropertyMetadata(GenericThemeStyle(GetType(ImagePicker))))
    End Sub

    Public Sub ShowImageSelectionDialog()
        Dim Opciones = New OpenFileDialogOptions With {.Title = [Literals].SelectTheImageFile,
                                                       .Extensions = {FileExtensions.ImageFiles}}
        Dim Archivo = OpenFileDialog.SelectFile(Opciones)
        ' Image changes only when a file was chosen and it still exists; otherwise the current
        ' image stays.
        If Archivo IsNot Nothing AndAlso Archivo.ExistsNow Then Image = Archivo.ToBitmapImage
    End Sub

End Class
End Namespace
