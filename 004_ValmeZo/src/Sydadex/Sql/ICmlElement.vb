Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' One element of a CML page: its name (the converter or component it stands for), its
    ''' attributes as expressions and, through IContainer, its child elements.
    ''' </summary>
    Public Interface ICmlElement
        Inherits IContainer(Of ICmlElement)

        Property Name As String

        Property Attributes As StringDictionary(Of IExpression)

    End Interface

End Namespace
