' XAML markup extension that supplies the raw values array of the given enum type, with no
' descriptions or images.
Imports System.Windows.Markup

Public Class EnumValues
    Inherits MarkupExtension

    Private ReadOnly _type As Type

    Public Sub New(t As Type)
        Me._type = t
    End Sub

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return [Enum].GetValues(Me._type)
    End Function

End Class
