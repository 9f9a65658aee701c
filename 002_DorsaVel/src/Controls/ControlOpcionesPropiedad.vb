Imports System.Collections

Namespace Controls
''' <summary>
''' Option list for one property of an object: the options come from OpcionesBinding (or are declared as
''' items), and picking one writes its SelectedValue into the property PropertySelector of Source (the
''' DataContext when Source is not set). The list collapses while Visible is false.
''' </summary>
Public Class ControlOpcionesPropiedad
    Inherits ListBox

    ''' <summary>
    ''' A new option list replaces ItemsSource, and the property value is read again, since the
    ''' matching option may exist only in the new list.
    ''' </summary>
    Public Shared ReadOnly OpcionesBindingProperty As DependencyProperty = DependencyProperty.Register("OpcionesBinding", GetType(IEnumerable), GetType(ControlOpcionesPropiedad), New FrameworkPropertyMetadata(Nothing, AddressOf OnOpcionesChanged))
    ''' <summary>
    ''' Source and PropertySelector both change what Propiedad resolves, so either change re-reads
    ''' the value.
    ''' </summary>
    Public Shared ReadOnly SourceProperty As DependencyProperty = DependencyProperty.Register("Source", GetType(Object), GetType(ControlOpcionesPropiedad), New FrameworkPropertyMetadata(Nothing, AddressOf OnSourceChanged))
    Public Shared ReadOnly PropertySelectorProperty As DependencyProperty = DependencyProperty.Register("PropertySelector", GetType(String), GetType(ControlOpcionesPropiedad), New FrameworkPropertyMetadata(Nothing, AddressOf OnSourceChanged))
    Public Shared ReadOnly VisibleProperty As DependencyProperty = DependencyProperty.Register("Visible", GetType(Boolean), GetType(ControlOpcionesPropiedad), New FrameworkPropertyMetadata(True, AddressOf OnVisibleChanged))

    ''' <summary>
    ''' Sincronizando is True while LeerValor sets SelectedValue. The resulting OnSelectionChanged
    ''' then does not write the just-read value back into the property.
    ''' </summary>
    Private Sincronizando As Boolean

    Public Sub New()
        ' When Source is unset, DataContext is the target, so a new DataContext re-reads the
        ' value.
        AddHandler DataContextChanged, Sub() LeerValor()
    End Sub

    Public Property OpcionesBinding As IEnumerable
        Get
            Return GetValue(OpcionesBindingProperty)
        End Get
        Set(value As IEnumerable)
            SetValue(OpcionesBindingProperty, value)
        End Set
    End Property

    Public Property Source As Object
        Get
            Return GetValue(SourceProperty)
        End Get
        Set(value As Object)
            SetValue(SourceProperty, value)
        End Set
    End Property

    Public Property PropertySelector As String
        Get
            Return GetValue(PropertySelectorProperty)
        End Get
        Set(value As String)
            SetValue(PropertySelectorProperty, value)
        End Set
    End Property

    Public Property Visible As Boolean
        Get
            Return GetValue(VisibleProperty)
        End Get
        Set(value As Boolean)
            SetValue(VisibleProperty, value)
        End Set
    End Property

    Private ReadOnly Property Objetivo As Object
        Get
            Return If(Source, DataContext)
        End Get
    End Property

    Private Function Propiedad() As Reflection.PropertyInfo
        If Objetivo Is Nothing OrElse String.IsNullOrEmpty(PropertySelector) Then Return Nothing
        ' The property is looked up by name on the target's runtime type on every call. The result
        ' is Nothing when the name does not match.
        Return Objetivo.GetType.GetProperty(PropertySelector)
    End Function

    ''' <summary>
    ''' Selects the option holding the property's current value.
    ''' </summary>
    Private Sub LeerValor()
        Dim prop = Propiedad()
        If prop Is Nothing Then Return
        Sincronizando = True
        SelectedValue = prop.GetValue(Objetivo)
        Sincronizando = False
    End Sub

    Protected Overrides Sub OnSelectionChanged(e As SelectionChangedEventArgs)
        MyBase.OnSelectionChanged(e)
        If Sincronizando Then Return
        Dim prop = Propiedad()
        ' A cleared selection gives a Nothing SelectedValue, which is not written, so the property
        ' keeps its last value.
        If prop Is Nothing OrElse Not prop.CanWrite OrElse SelectedValue Is Nothing Then Return
        Dim value = SelectedValue
        If Not prop.PropertyType.IsInstanceOfType(value) Then
            ' Values of another type are converted. For an enum property, an option "Red" goes
            ' through Enum.Parse by its text. For an Integer property, a string "5" becomes 5
            ' through Convert.ChangeType. A value that cannot be converted throws.
            value = If(prop.PropertyType.IsEnum, [Enum].Parse(prop.PropertyType, value.ToString), Convert.ChangeType(value, prop.PropertyType))
        End If
        prop.SetValue(Objetivo, value)
    End Sub

    Private Shared Sub OnOpcionesChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim c = DirectCast(d, ControlOpcionesPropiedad)
        c.ItemsSource = TryCast(e.NewValue, IEnumerable)
        c.LeerValor()
    End Sub

    Private Shared Sub OnSourceChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ControlOpcionesPropiedad).LeerValor()
    End Sub

    Private Shared Sub OnVisibleChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' Collapsed, unlike Hidden, also gives up the list's layout space.
        DirectCast(d, ControlOpcionesPropiedad).Visibility = If(CBool(e.NewValue), Visibility.Visible, Visibility.Collapsed)
    End Sub
End Class
End Namespace
