' Turns markdown into XML nodes. The text comes from an inline Text expression or from a file
' whose YAML header is skipped. The markdown is transformed and split into elements. Any element
' that IsComponent reports as a component is replaced by the output of its own converter, and the
' rest pass through unchanged.
Imports Sydadex.Sql
Imports System.IO
Imports System.Xml.Linq

<NonTranslatableDescription("MARKDOWN")>
Public Class CmlMarkdownConverter
    Inherits CmlConverter

    Public Property File As IExpression(Of FileInfo)

    Public Property Text As IExpression(Of String)
    Public Sub New(element As ICmlElement)
        MyBase.New(element)

        If Me.Element.Attributes.ContainsKey("File") Then
            File = CType(GetType(IExpression(Of FileInfo)).CreateFrom(Me.Element.Attributes("File"), Nothing), IExpression(Of FileInfo))
        End If

        If Me.Element.Attributes.ContainsKey("Text") Then
            Text = CType(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("Text"), Nothing), IExpression(Of String))
        End If

    End Sub

    Public Function MarkdownText(engine As EngineContext) As String

        ' Text wins when both attributes are present. With neither attribute the markdown is
        ' empty.
        If Text IsNot Nothing Then
            Return Text.Evaluate(engine)
        End If

        If File IsNot Nothing Then
            Return File.Evaluate(engine).ReadContentWithoutYaml()
        End If

        Return String.Empty

    End Function

    ''' <summary>
    ''' As an iterator this runs only when the result is enumerated, so the markdown is read and
    ''' transformed at that point, not when Evaluate is called.
    ''' </summary>
    Public Overrides Iterator Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)

        Dim md = MarkdownText(engine).MarkDownTransform()

        Dim elements = md.ToXElements()

        For Each hr In elements

            ' A component's nodes are yielded in its place, flattened into the same sequence, so
            ' document order is kept.
            If hr.IsComponent(engine) Then
                Dim cmlcov = hr.ToSydadexXml().GetCmlConverter(engine)

                For Each item In cmlcov.Evaluate(engine)
                    Yield item
                Next
                Continue For
            End If

            Yield hr


        Next


    End Function


End Class
