Imports DevExpress.Xpf.Bars
Imports ValmeZo.Language

Namespace Controls
''' <summary>
''' A ribbon button that clears the property PropertyName of its DataContext (the panel or model
''' being edited): the list, selection or value held there is removed.
''' </summary>
Public Class BotonRemoverPropiedadModelo
    Inherits BarButtonItem

    Public Shared ReadOnly PropertyNameProperty As DependencyProperty = DependencyProperty.Register("PropertyName", GetType(String), GetType(BotonRemoverPropiedadModelo), New FrameworkPropertyMetadata(Nothing))

    Public Sub New()
        Content = Literals.Delete
        Glyph = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")
    End Sub

    Public Property PropertyName As String
        Get
            Return GetValue(PropertyNameProperty)
        End Get
        Set(value As String)
            SetValue(PropertyNameProperty, value)
        End Set
    End Property

    Protected Overrides Sub OnItemClick(e As ItemClickEventArgs)
        MyBase.OnItemClick(e)
        Dim target = DataContext
        If target Is Nothing OrElse String.IsNullOrEmpty(PropertyName) Then Return
        Dim prop = target.GetType.GetProperty(PropertyName)
        If prop Is Nothing OrElse Not prop.CanWrite Then Return
        ' A list property gets an empty list of its kind; any other property is cleared.
        Dim valor As Object = Nothing
        If prop.PropertyType.IsGenericType AndAlso prop.PropertyType.GetGenericTypeDefinition Is GetType(IEnumerable(Of )) Then
            valor = Array.CreateInstance(prop.PropertyType.GetGenericArguments(0), 0)
        End If
        prop.SetValue(target, valor)
    End Sub
End Class
End Namespace
