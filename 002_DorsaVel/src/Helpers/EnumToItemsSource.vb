Imports System.Windows.Markup

Namespace Helpers
''' <summary>
''' {helpers:EnumToItemsSource {x:Type SomeEnum}}: the enum's values as items with Code (the value) and
''' Item (its localized description), for ValueMember="Code" DisplayMember="Item".
''' </summary>
Public Class EnumToItemsSource
    Inherits MarkupExtension

    Public Property EnumType As Type

    Public Sub New()
    End Sub

    Public Sub New(enumType As Type)
        Me.EnumType = enumType
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        If EnumType Is Nothing OrElse Not EnumType.IsEnum Then Return New List(Of Object)
        Return [Enum].GetValues(EnumType).Cast(Of Object).
            Select(Function(value) New With {.Code = value, .Item = New EnumItem(Of Object)(value).Display}).ToList
    End Function
End Class
End Namespace
