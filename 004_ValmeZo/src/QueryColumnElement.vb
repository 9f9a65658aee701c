' Describes one query column from a source element. The column's SQL comes from the element's
' Expression attribute, its alias from the Alias attribute or from NameOf of that SQL, and the
' business item is resolved from the same SQL in the catalog. Sort and visibility settings are
' read too. Initialize then writes default Value, Header and Format attributes back onto the same
' element. ColumnDefinition and OrderDefinition give the text used as "sql AS alias" and for
' ordering.
Imports Crono.Sql

Public Class QueryColumnElement
    Private ReadOnly SourceElement As ICmlElement

    Public ReadOnly Property Expression As IExpression
    Public ReadOnly Property CronoSql As String
    Public ReadOnly Property [Alias] As String
    Public ReadOnly Property OrderByPosition As Integer
    Public ReadOnly Property BusinessItem As ICommonBusinessItem
    Public ReadOnly Property IsOrderByColumn As Boolean
    Public ReadOnly Property IsDescending As Boolean
    Public ReadOnly Property OrderDefinition As String
    Public ReadOnly Property IsVisible As Boolean

    Public Sub New(element As ICmlElement, cat As ICatalog)
        SourceElement = element
        ' Expression is read through the indexer with no presence check; IsQueryColumnElement
        ' tests for this key before a caller builds a column.
        _Expression = element.Attributes("Expression")
        _CronoSql = Expression.CronoSql()

        Dim aliasAttribute As IExpression = SourceElement.GetAttribute("Alias")
        If aliasAttribute IsNot Nothing Then
            _Alias = CStr(aliasAttribute.Evaluate(Nothing, Nothing, Nothing))
        Else
            ' With no Alias attribute, the alias is what the catalog returns when NameOf(<column
            ' sql>) is evaluated.
            _Alias = CStr(String.Format("NameOf({0})", CronoSql).ToExpression(cat).Evaluate(Nothing, Nothing, Nothing))
        End If

        _BusinessItem = CType(CronoSql.ToExpression(cat).BusinessItem, ICommonBusinessItem)

        Dim orderByAttribute As IExpression = element.GetAttribute("OrderByPosition")
        _IsOrderByColumn = orderByAttribute IsNot Nothing

        Dim visibleAttribute As IExpression
        ' OrderByPosition, IsDescending and OrderDefinition are only set when an OrderByPosition
        ' attribute exists; otherwise they stay 0, False and Nothing.
        If IsOrderByColumn Then
            _OrderByPosition = orderByAttribute.Evaluate(Of Integer)()
            Dim descendingAttribute As IExpression = element.GetAttribute("IsDescending")
            _IsDescending = descendingAttribute IsNot Nothing AndAlso descendingAttribute.Evaluate(Of Boolean)()
            _OrderDefinition = [Alias].EncorchetaSiToca & If(IsDescending, " DESC", "")
        End If

        visibleAttribute = element.GetAttribute("IsVisible")
        ' A missing IsVisible attribute means visible; only an attribute that evaluates to False
        ' hides the column.
        _IsVisible = visibleAttribute Is Nothing OrElse visibleAttribute.Evaluate(Of Boolean)()

        ' Runs last because Initialize reads Alias and BusinessItem, which must already be set.
        Initialize()
    End Sub

    Public Shared Function IsQueryColumnElement(element As ICmlElement) As Boolean
        Return element.[Is]("table column") AndAlso element.Attributes.ContainsKey("Expression")
    End Function

    Public ReadOnly Property ColumnDefinition As String
        Get
            Return String.Format("{0} AS {1}", CronoSql, [Alias].EncorchetaSiToca)
        End Get
    End Property

    ''' <summary>
    ''' Adds each default only where the element lacks that attribute, so explicit attributes always
    ''' win; Format is added only when a business item was resolved.
    ''' </summary>
    Private Sub Initialize()
        Dim valueKey As String = "Value"
        Dim headerKey As String = "Header"
        Dim formatKey As String = "Format"

        If Not SourceElement.HasAttribute(valueKey) Then
            SourceElement.Attributes.Add(valueKey, String.Format("ValueOf({0})", [Alias].EncorchetaSiToca).ToExpression())
        End If

        If Not SourceElement.HasAttribute(headerKey) Then
            SourceElement.Attributes.Add(headerKey, [Alias].CronoSerialize.ToExpression())
        End If

        If Not SourceElement.HasAttribute(formatKey) AndAlso BusinessItem IsNot Nothing Then
            SourceElement.Attributes.Add(formatKey, BusinessItem.Format.CronoSerialize.ToExpression())
        End If
    End Sub
End Class
