' Rewrites an XDocument according to transform elements embedded in it. Apply first handles every
' move-up transform, which moves its children to a target located from the transform itself and
' then deletes the transform. The remaining transform elements are then detached from the
' document, and each is applied, in list order, to the elements its CSS selector matches. A
' transform's type picks the edit, and its child elements are the content that gets inserted.
Imports Sydadex.Sql

Public MustInherit Class SydadexXmlTransformation
    Implements IStatic

    Private Const TransformElementName As String = "transform"

    Protected Sub New()
    End Sub

    Public Shared Sub Apply(xdoc As XDocument)
        Dim transforms = xdoc.SelectWithCss(TransformElementName).ToList
        ' Loops over a copy because the list is changed inside the loop.
        For Each transform In transforms.ToList
            If transform.AttributeValue(Of TransformationTypes)(CommonAttributeNames.Type) = TransformationTypes.MoveUp Then
                transforms.Remove(transform)
                ApplyMoveUp(transform)
            End If
        Next
        ' Detaching the remaining transforms keeps them out of the output and out of the selector
        ' matches, while the list still holds them for the loop below.
        System.Xml.Linq.Extensions.Remove(transforms)
        For Each transform In transforms
            Apply(xdoc, transform)
        Next
    End Sub

    Private Shared Sub Apply(xdoc As XDocument, transform As XElement)
        Dim selector = transform.GetAttributeValue("selector")
        Dim transformationType = transform.AttributeValue(Of TransformationTypes)(CommonAttributeNames.Type)
        ' The transform is detached but still owns these children, so each Add or AddAfterSelf
        ' copies them and every matched element gets its own copy.
        Dim children = transform.Elements.ToList
        ' An empty selector makes the transform do nothing, whatever its type.
        If Not selector.IsNullOrEmpty Then
            For Each element In xdoc.SelectWithCss(selector)
                Select Case transformationType
                    Case TransformationTypes.ReplaceChildren
                        element.RemoveNodes()
                        element.Add(children)
                    Case TransformationTypes.Replace
                        element.AddAfterSelf(children)
                        element.Remove()
                    Case TransformationTypes.AddAfter
                        element.AddAfterSelf(children)
                    Case TransformationTypes.AddBefore
                        element.AddBeforeSelf(children)
                    Case TransformationTypes.Add
                        element.Add(children)
                    Case TransformationTypes.Remove
                        Dim parent = element.Parent
                        element.Remove()
                        parent.InitNotEmptyTag()
                    Case TransformationTypes.AddIntermediate
                        ' Only child elements are wrapped; text nodes stay directly under the
                        ' element. The wrapper is a copy of the first transform child, so its own
                        ' content comes before the moved elements.
                        Dim currentChildren = element.Elements.ToList
                        currentChildren.Remove()
                        Dim intermediate As New XElement(children.FirstOrDefault)
                        intermediate.Add(currentChildren)
                        element.Add(intermediate)
                    Case TransformationTypes.AddParent
                        ' Wraps a copy of the matched element in a copy of the first transform
                        ' child, and puts the result where the element was.
                        Dim parentElement As New XElement(children.First)
                        parentElement.Add(New XElement(element))
                        element.AddBeforeSelf(parentElement)
                        element.Remove()
                    Case TransformationTypes.AddClass
                        Dim className = transform.GetAttribute("class")
                        element.AddClass(className)
                    Case Else
                        Throw New SydadexException(Language.Literals.UnrecognizedTransformationType)
                End Select
            Next
        End If
    End Sub

    Private Shared Sub ApplyMoveUp(transform As XElement)
        Dim selector = transform.GetAttributeValue("selector")
        Dim target = transform.FindCssElementMovingUp(selector)
        If target IsNot Nothing Then
            ' Children are detached and re-added, so they move rather than copy; when no target is
            ' found, the transform and its children are dropped together.
            For Each child In transform.Elements.ToList
                child.Remove()
                target.Add(child)
            Next
        End If
        transform.Remove()
    End Sub
End Class
