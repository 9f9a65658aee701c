' Builds one table cell (`td`) for a column, using expressions parsed from the element's
' attributes when the converter is constructed. Evaluate applies the element's attributes and
' class, formats the evaluated value as the cell text, appends child output, and then passes the
' raw value to AddDataTableAttributes. That method gives non-string values an ordering attribute
' and right-aligns numeric cells. For numeric cells it also right-aligns the header cell that the
' table converter stored in THead, using HeadAlignmentAdded so this converter instance does it
' only once.
Imports Sydadex.Sql

<NonTranslatableDescription("TABLE COLUMN")>
Public Class CmlTableColumnConverter
    Inherits CmlConverter

    Public Sub New(element As ICmlElement)
        MyBase.New(element)

        ' Every attribute is optional, and a missing one leaves its property Nothing, which
        ' Evaluate treats as "not set".
        If element.Attributes.ContainsKey("Value") Then Value = element.Attributes("Value")
        If element.Attributes.ContainsKey("Format") Then Format = CType(GetType(Sql.IExpression(Of IFormat)).CreateFrom(element.Attributes("Format"), Nothing), Sql.IExpression(Of IFormat))
        If element.Attributes.ContainsKey("Header") Then Header = CType(GetType(Sql.IExpression(Of String)).CreateFrom(element.Attributes("Header"), Nothing), Sql.IExpression(Of String))
        If element.Attributes.ContainsKey("Class") Then [Class] = CType(GetType(Sql.IExpression(Of String)).CreateFrom(element.Attributes("Class"), Nothing), Sql.IExpression(Of String))
        If element.Attributes.ContainsKey("HeaderClass") Then HeaderClass = CType(GetType(Sql.IExpression(Of String)).CreateFrom(element.Attributes("HeaderClass"), Nothing), Sql.IExpression(Of String))
        If element.Attributes.ContainsKey("IsVisible") Then IsVisible = CType(GetType(Sql.IExpression(Of Boolean)).CreateFrom(element.Attributes("IsVisible"), Nothing), Sql.IExpression(Of Boolean))
    End Sub
    Public Property Expression As Sql.IExpression
    Public Property OrderByPosition As Sql.IExpression
    Public Property IsDescending As Sql.IExpression
    Public Property [Alias] As Sql.IExpression

    Public Property Value As Sql.IExpression
    Public Property Format As Sql.IExpression(Of IFormat)
    Public Property [Class] As Sql.IExpression(Of String)
    Public Property Header As Sql.IExpression(Of String)
    Public Property HeaderClass As Sql.IExpression(Of String)
    Public Property IsVisible As Sql.IExpression(Of Boolean)

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim td = <td/>
        Me.AddAttributes(td, engine)

        If [Class] IsNot Nothing Then
            Dim headerClassValue = [Class].Evaluate(engine)
            If Not headerClassValue.IsNullOrEmpty() Then
                td.AddClass(headerClassValue)
            End If
        End If

        ' cellValue stays Nothing when there is no Value attribute, so AddDataTableAttributes adds
        ' nothing for cells built only from child content.
        Dim cellValue As Object = Nothing
        If Me.Value IsNot Nothing Then
            cellValue = Me.Value.Evaluate(Of Object)(engine)
            Dim strFormat As String = Nothing
            If Format IsNot Nothing Then strFormat = Format.Evaluate(engine)?.DisplayFormat()

            ' Falls back to the default format of the value's runtime type when Format is absent
            ' or its DisplayFormat is empty. For example, a Date value with no Format uses the
            ' Date type's default string format. A Nothing value leaves the format Nothing.
            If strFormat.IsNullOrEmpty Then
                strFormat = If(cellValue Is Nothing, Nothing, cellValue.GetType().DefaultStringFormat())
            End If
            Dim strValue = strFormat.ApplyFormatTo(cellValue)
            td.Value = strValue
        End If

        ' Child output is appended after the formatted text, so a cell can contain both.
        If Not Items.IsNullOrEmpty Then Me.AddChilds(td, engine)

        AddDataTableAttributes(td, cellValue)

        Return {td}
    End Function

    Public Sub AddDataTableAttributes(td As XElement, value As Object)
        ' Outside any table converter the ?. yields Nothing, and the If below treats Nothing as
        ' False. A Nothing value also makes it False, so no attributes are added in either case.
        Dim addAttribute As Boolean? = TableConverter()?.UseDataTableAttributes() AndAlso value IsNot Nothing

        If addAttribute AndAlso Not TypeOf value Is String AndAlso addAttribute Then

            ' The ordering attribute holds the NeutralForm.FormatNeutral text, which is separate
            ' from the displayed formatted text, so strings never get it.
            Dim formattedValue = NeutralForm.FormatNeutral(value, Nothing)
            td.AddAttribute(TableOrderAttributeName, formattedValue)
            If value.GetType.IsNumericType Then

                td.AddClass("text-right")
                ' THead is only set once the table converter has built the header, and the ?.
                ' skips the header when it is still Nothing.
                If Not HeadAlignmentAdded Then
                    HeadAlignmentAdded = True
                    THead?.AddClass("text-right")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Nearest enclosing table converter, or Nothing when the column is not inside a table.
    ''' </summary>
    Private Function TableConverter() As CmlTableConverter
        Return Ancestor(Of CmlTableConverter)()
    End Function

    Public Property HeadAlignmentAdded As Boolean = False
    Public Property THead As XElement

End Class
