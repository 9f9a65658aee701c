Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo

Namespace Controles
''' <summary>
''' A text box without a label for a file name, telling the file patterns (FileExtensions) it
''' expects in its tooltip.
''' </summary>
Public Class EditorSinLabelConP
    Inherits TextBox

    ''' <summary>
    ''' A FileName change is copied into Text only while the box is empty (see OnFileNameChanged).
    ''' </summary>
    Public Shared ReadOnly FileNameProperty As DependencyProperty = DependencyProperty.Register("FileName", GetType(String), GetType(EditorSinLabelConP),
        New FrameworkPropertyMetadata(Nothing, AddressOf OnFileNameChanged))

    Public Shared ReadOnly FileExtensionsProperty As DependencyProperty = DependencyProperty.Register("FileExtensions", GetType(IEnumerable(Of FileExtensions)), GetType(EditorSinLabelConP),
        New FrameworkPropertyMetadata(Nothing, AddressOf OnFileExtensionsChanged))

    ''' <summary>
    ''' A name offered while the box is still empty.
    ''' </summary>
    Public Property FileName As String
        Get
            Return GetValue(FileNameProperty)
        End Get
        Set(value As String)
            SetValue(FileNameProperty, value)
        End Set
    End Property

    Public Property FileExtensions As IEnumerable(Of FileExtensions)
        Get
            Return GetValue(FileExtensionsProperty)
        End Get
        Set(value As IEnumerable(Of FileExtensions))
            SetValue(FileExtensionsProperty, value)
        End Set
    End Property

    Private Shared Sub OnFileNameChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim editor = DirectCast(d, EditorSinLabelConP)
        ' SetCurrentValue changes Text without replacing a binding on it. A box that already holds
        ' text keeps it, so Text "" with FileName "a.csv" shows "a.csv", but Text "b.csv" stays as
        ' it is.
        If String.IsNullOrEmpty(editor.Text) AndAlso Not String.IsNullOrEmpty(e.NewValue) Then editor.SetCurrentValue(TextProperty, e.NewValue)
    End Sub

    Private Shared Sub OnFileExtensionsChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim extensiones = TryCast(e.NewValue, IEnumerable(Of FileExtensions))
        ' Collects the patterns of every extension, drops repeats and joins them with "; ". For
        ' example, extensions with patterns {A, B} and {B, C} give "A; B; C". Setting
        ' FileExtensions to Nothing removes the tooltip.
        DirectCast(d, EditorSinLabelConP).ToolTip = If(extensiones Is Nothing, Nothing,
            String.Join("; ", extensiones.SelectMany(Function(ext) ext.Patterns).Distinct))
    End Sub
End Class
End Namespace
