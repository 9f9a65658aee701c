' A content control that carries a page's caption, description, image and a flag for showing its
' title, each as a dependency property so it can be bound and styled.
Imports System.Windows
Imports System.Windows.Media
Imports System.Windows.Controls

Namespace Controls
    Public Class PaginaViewItem
        Inherits ContentControl
        Implements IPaginaViewItem

        Friend SourceGroup As PaginaViewGroupItem

        ''' <summary>
        ''' Registered without metadata, so Caption, Description and Image default to Nothing and
        ''' ShowTitleOnView defaults to False.
        ''' </summary>
        Public Shared ReadOnly CaptionProperty As DependencyProperty = DependencyProperty.Register("Caption", GetType(String), GetType(PaginaViewItem))

        Public Shared ReadOnly DescriptionProperty As DependencyProperty = DependencyProperty.Register("Description", GetType(String), GetType(PaginaViewItem))

        Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(ImageSource), GetType(PaginaViewItem))

        Public Shared ReadOnly ShowTitleOnViewProperty As DependencyProperty = DependencyProperty.Register("ShowTitleOnView", GetType(Boolean), GetType(PaginaViewItem))

        ''' <summary>
        ''' The wrappers only forward to GetValue and SetValue, because WPF bindings and XAML set
        ''' the dependency property directly and skip anything else placed here.
        ''' </summary>
        Public Property Caption As String
            Get
                Return GetValue(CaptionProperty)
            End Get
            Set(ByVal value As String)
                SetValue(CaptionProperty, value)
            End Set
        End Property

        Public Property Description As String
            Get
                Return GetValue(DescriptionProperty)
            End Get
            Set(ByVal value As String)
                SetValue(DescriptionProperty, value)
            End Set
        End Property

        Public Property Image As ImageSource
            Get
                Return GetValue(ImageProperty)
            End Get
            Set(ByVal value As ImageSource)
                SetValue(ImageProperty, value)
            End Set
        End Property

        Public Property ShowTitleOnView As Boolean
            Get
                ' The boxed value from GetValue is converted back to Boolean on return.
                Return GetValue(ShowTitleOnViewProperty)
            End Get
            Set(ByVal value As Boolean)
                SetValue(ShowTitleOnViewProperty, value)
            End Set
        End Property
    End Class
End Namespace
