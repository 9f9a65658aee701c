' Two XAML markup extensions. EnumItems gives the described items of the enum type named in
' markup, built with Sql.DescriptionAttribute. EnumDescription gives the description of a single
' enum value through the DescriptionAttribute extension on Enum.
Imports System.Windows.Markup
Imports Crono.Sql

Public Class EnumItems
    Inherits MarkupExtension

    Private ReadOnly _type As Type

    Public Sub New(t As Type)
        Me._type = t
    End Sub

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return EnumItem(Of Object).GetValues(GetType(Sql.DescriptionAttribute), Me._type)
    End Function

End Class

Public Class EnumDescription
    Inherits MarkupExtension

    Private ReadOnly _EnumValue As [Enum]

    Public Sub New(ev As [Enum])
        Me._EnumValue = ev
    End Sub

    Public Overrides Function ProvideValue(ByVal serviceProvider As System.IServiceProvider) As Object
        Return _EnumValue.DescriptionAttribute
    End Function

End Class
