' Renders the content that a component reference supplies to a component. It climbs to the nearest
' component converter that contains this element, then takes the items of that component's parent,
' which is the reference. An optional Name picks the first of those items that matches, and only
' its children are evaluated.
Imports Sydadex.Sql

<NonTranslatableDescription("COMPONENT CONTENT")>
Public Class CmlComponentContentConverter
    Inherits CmlConverter

    Sub New(ByVal element As ICmlElement)
        MyBase.New(element)
        If element.Attributes.ContainsKey("Name") Then Name = CType(GetType(IExpression(Of String)).CreateFrom(element.Attributes("Name")), IExpression(Of String))
    End Sub

    Public Property Name As IExpression(Of String)

    Public Overrides Function Evaluate(ByVal engine As EngineContext) As IEnumerable(Of XNode)
        Dim strName As String = Name?.Evaluate(engine)

        Dim parentConverterItems = ComponentConverter()?.ParentConverter?.Items

        ' When Name is missing or evaluates to Nothing, all of the reference's items are rendered;
        ' when no item matches, Nothing is passed on.
        If Not strName Is Nothing Then
            Dim targetElement = parentConverterItems _
            .EmptyIfNull _
            .Where(Function(i) i.Is(strName)) _
            .FirstOrDefault()

            parentConverterItems = targetElement?.Items
        End If

        Return Evaluate(parentConverterItems, engine).ToList()
    End Function

    Private Function ComponentConverter() As CmlComponentConverter

        Dim parent = ParentConverter

        ' Components that do not contain this element, such as siblings, are skipped, so the
        ' enclosing definition is the one found.
        While parent IsNot Nothing

            If TypeOf parent Is CmlComponentConverter Then

                Dim contains = parent.Element.AllItems.Contains(Element)

                If contains Then Return CType(parent, CmlComponentConverter)
            End If

            parent = parent.ParentConverter
        End While

        Return Nothing
    End Function

End Class
