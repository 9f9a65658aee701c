' Wraps the source element's attributes and children in a root element whose name is always html,
' whatever the source element is called.
Imports System.Xml.Linq
Imports Sydadex.Sql

<NonTranslatableDescription("HTML")>
Public Class CmlHtmlConverter
    Inherits CmlConverter

    Public Sub New(element As ICmlElement)
        MyBase.New(element)
    End Sub

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        ' The name comes from the literal, not from Element.Name.
        Dim doc As XElement = <html></html>

        AddAttributes(doc, engine)
        AddChilds(doc, engine)

        Return {doc}
    End Function

End Class
