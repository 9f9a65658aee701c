' Turns a container element into XML by evaluating each child's converter in order and lazily
' yielding every node it produces, sharing one engine context.
Imports Sydadex.Sql
Imports Sydadex.Xml
<NonTranslatableDescription("CONTAINER")>
Public Class CmlContainerConverter
    Inherits CmlConverter
    Public Sub New(element As ICmlElement)
        MyBase.New(element)
    End Sub
    Public Overrides Iterator Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        ' The cast throws if the element isn't an IContainer(Of ICmlElement); because this is an
        ' iterator, that only happens once enumeration starts.
        For Each item As ICmlElement In DirectCast(Element, IContainer(Of ICmlElement)).Items
            Dim c As CmlConverter = item.GetCmlConverter(engine)
            For Each node As XNode In c.Evaluate(engine)
                Yield node
            Next
        Next
    End Function
End Class
