' Builds a select-style element. It first takes the source element's own attributes and children.
' It then adds one option per row of an optional DataTable expression, and marks the first option
' whose text equals an optional Value expression with selected="selected".
Imports System.Xml.Linq
Imports Sydadex.Sql

<NonTranslatableDescription("SELECT")>
Public Class CmlSelectConverter
    Inherits CmlConverter

    Public Property Data As IExpression(Of DataTable)

    Public Property Value As IExpression(Of String)

    Public Sub New(element As ICmlElement)
        MyBase.New(element)

        If Me.Element.Attributes.ContainsKey("Data") Then
            Data = CType(GetType(IExpression(Of DataTable)).CreateFrom(Me.Element.Attributes("Data"), Nothing), IExpression(Of DataTable))
        End If

        If Me.Element.Attributes.ContainsKey("Value") Then
            Value = CType(GetType(IExpression(Of String)).CreateFrom(Me.Element.Attributes("Value"), Nothing), IExpression(Of String))
        End If

    End Sub

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)

        ' Unlike the generic converter, the element name is used without replacing spaces or
        ' trimming underscores.
        Dim selectElement As New XElement(Element.Name.ToXName)
        selectElement.InitNotEmptyTag()

        AddAttributes(selectElement, engine)
        AddChilds(selectElement, engine)

        ' Options from the data are appended after the children added by AddChilds, so declared
        ' children come first. A missing Data attribute or a Nothing table adds no options.
        If Data IsNot Nothing Then

            Dim dt = Data.Evaluate(engine)

            If dt IsNot Nothing Then

                For Each row As DataRow In dt.Rows
                    Dim optionElement As XElement = <option/>
                    ' Only the first column is used, and it becomes the option's text. No value
                    ' attribute is set.
                    optionElement.Value = row(0).ToString()
                    selectElement.Add(optionElement)
                Next

            End If
        End If


        ' The search covers every descendant option, including ones from AddChilds, and compares
        ' text exactly. For example, rows "A" and "B" with Value "B" select the second option.
        ' With no match, nothing is marked.
        If Value IsNot Nothing Then
            Dim selectedValue = Value.Evaluate(engine)

            If selectedValue IsNot Nothing Then
                Dim selectedOption = selectElement.DescendantsNamed(<option/>).Where(Function(o)
                                                                        Return o.Value = selectedValue
                                                                    End Function).FirstOrDefault()
                If selectedOption IsNot Nothing Then
                    selectedOption.AddAttribute("selected", "selected")
                End If
            End If

        End If

        Return {selectElement}
    End Function


End Class
