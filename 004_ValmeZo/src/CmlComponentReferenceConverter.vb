' Renders one use of a component. It fetches and caches the component's converter and makes itself
' that converter's parent, which is what lets the component produce output. It then copies the
' reference element's extra attributes onto the output. The targets are every element marked
' IsTargetForAttributes, or else the top-level result elements when none is marked.
Imports Sydadex.Sql

Public Class CmlComponentReferenceConverter
    Inherits CmlConverter
    Private ReadOnly Component As CmlComponent
    Private _ComponentConverter As CmlComponentConverter

    Sub New(ByVal element As ICmlElement, ByVal component As CmlComponent)
        MyBase.New(element)
        Me.Component = component
    End Sub

    Public Overrides Function Evaluate(ByVal engine As EngineContext) As IEnumerable(Of XNode)

        Return EvaluateServer(engine)

    End Function

    Public Function EvaluateServer(ByVal engine As EngineContext) As IEnumerable(Of XNode)

        Dim converter = ComponentConverter(engine)
        ' Set again on each call, because the component converter only renders when its parent is
        ' a reference.
        converter.ParentConverter = Me

        Dim result As List(Of XNode) = converter.Evaluate(engine).ToList()

        ' Only attributes left after AttributesNotIn against the component element are copied.
        Dim attributes = Element.AttributesNotIn(converter.Element)

        Dim sTargets = "IsTargetForAttributes"

        Dim targetElements = result.OfType(Of XElement)().ToList()

        Dim groupedTargets = targetElements.SelectMany(Function(e) e.MeAndDescendants()).Where(Function(e) e.HasAttribute(sTargets)).ToList()

        ' When no element is marked, the top-level elements of the result receive the attributes.
        If groupedTargets.IsEmpty() Then
            groupedTargets.AddRange(targetElements)
        End If

        For Each elem As XElement In groupedTargets
            elem.RemoveAttributeIfExists(sTargets)

            For Each keyPair In attributes
                ' An attribute the output already has is kept. A reference class="x" does not
                ' overwrite an element's existing class.
                If Not elem.HasAttribute(keyPair.Key) Then

                    AddAttribute(elem, keyPair.Key, keyPair.Value, engine)
                End If
            Next
        Next
        Return result

    End Function

    Private Function ComponentConverter(ByVal engine As Object) As CmlComponentConverter

        ' The converter is created once per reference instance and reused on later evaluations.
        If _ComponentConverter Is Nothing Then
            _ComponentConverter = Component.Element.GetCmlConverter(engine)
            _ComponentConverter.ParentConverter = Me
        End If

        Return _ComponentConverter
    End Function

    Friend Function Variables(ByVal engine As EngineContext) As IEnumerable(Of ISqlVariable)
        Return ComponentConverter(engine).Variables(engine)
    End Function

End Class
