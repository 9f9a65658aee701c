' Builds one output element named after the source element, with spaces in the name made into
' underscores and leading underscores removed, then fills it through AddAttributes and AddChilds.
Imports System.Xml.Linq
Imports Sydadex.Sql

Public Class CmlGenericConverter
    Inherits CmlConverter


    Public Sub New(element As ICmlElement)
        MyBase.New(element)
    End Sub

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)

        ' For example, " my tag" becomes "_my_tag" after Replace and then "my_tag" after
        ' TrimStart.
        Dim name As String = Element.Name.Replace(" ", "_").TrimStart("_"c)
        Dim hr As New XElement(name.ToXName)
        hr.InitNotEmptyTag()
        AddAttributes(hr, engine)
        AddChilds(hr, engine)

        Return {hr}
    End Function

End Class
