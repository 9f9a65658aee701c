' Produces an empty `tr` that carries only the element's attributes, and the table converter
' appends the cells. TableColumns converts each child and throws if any child is not a column
' converter.
Imports Sydadex.Sql

<NonTranslatableDescription("TABLE ROW")>
Public Class CmlTableRowConverter
    Inherits CmlConverter

    Public Sub New(element As ICmlElement)
        MyBase.New(element)
    End Sub

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim tr = <tr></tr>
        AddAttributes(tr, engine)
        Return {tr}
    End Function

    Private Function TableColumns(engine As EngineContext) As IEnumerable(Of CmlTableColumnConverter)
        Dim items = Childs().Select(Function(c) GetConverter(c, engine)).ToList()
        For Each c In items
            If TypeOf c IsNot CmlTableColumnConverter Then Throw New SydadexException(Language.Literals.TableRowContentIsNotTableColumnExceptionMessage)
        Next
        Return items.Cast(Of CmlTableColumnConverter)()
    End Function

End Class
