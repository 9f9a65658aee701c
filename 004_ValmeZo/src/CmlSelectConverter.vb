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

        ' Unlike the generic converter, the element name is used as is, without replacing
        ' spaces.
        Dim select1 As New XElement(Element.Name.ToXName)
        select1.InitNotEmptyTag()

        AddAttributes(select1, engine)
        AddChilds(select1, engine)

        ' Generated options are appended after any explicitly written children. A missing Data
        ' attribute or a Nothing table adds no options.
        If Data IsNot Nothing Then

            Dim dt = Data.Evaluate(engine)

            If dt IsNot Nothing Then

                For Each row As DataRow In dt.Rows
                    Dim option1 As XElement = <option/>
                    ' Only the first column is read, and it becomes the option's text. For
                    ' example, a row ("Red", 5) yields an option with text "Red".
                    option1.Value = row(0).ToString()
                    select1.Add(option1)
                Next

            End If
        End If


        If Value IsNot Nothing Then
            Dim value1 = Value.Evaluate(engine)

            If value1 IsNot Nothing Then
                ' The search covers all options, written or generated. Only the first whose
                ' text exactly equals the value is marked selected. If nothing matches,
                ' nothing is selected.
                Dim sop = select1.DescendantsNamed(<option/>).Where(Function(o)
                                                                        Return o.Value = value1
                                                                    End Function).FirstOrDefault()
                If sop IsNot Nothing Then
                    sop.AddAttribute("selected", "selected")
                End If
            End If

        End If

        Return {select1}
    End Function


End Class
