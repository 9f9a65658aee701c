' Combines filter predicates under one AND or OR union into a single condition, and groups can
' nest inside groups. An instance is built empty, from a list of predicates, from a query's
' predicates or from a parsed expression. SydadexSql joins the enabled predicates, and
' SydadexSqlThatAppliesTo keeps only those the given query accepts. FilterColumn and
' FilterColumnInSheet turn a column, a value and an operator into a new predicate.
Imports Crono.Sql

<SerializationPriorityAttribute(SerializationPriorities.FilterMulticondition)>
Public Class MultiPredicate
    Inherits MultiPredicateBase

#Region "CONSTRUCTORES"
    ''' <summary>
    ''' A multi-predicate expression is wrapped whole. A single predicate becomes the only member of
    ''' a new AND group. Any other expression throws.
    ''' </summary>
    Public Shared Function CreateFromExpression(exp As IExpression) As MultiPredicate
        If exp.IsMultiPredicate Then
            Return New MultiPredicate(exp)
        ElseIf exp.IsPredicate Then
            Dim mp As New MultiPredicate
            mp.Predicados.AddPredicate(Predicate.CreatePredicate(exp))
            Return mp
        Else
            Throw New NotImplementedException()
        End If
    End Function

    ''' <summary>
    ''' Every constructor runs this first, so each instance owns its own collection and starts as
    ''' AND. The collection's update requests are forwarded as property-change notifications.
    ''' </summary>
    Sub New()
        _Predicados = New Predicados(Me)
        UnionType = TiposUnionFiltros.And
        AddHandler Predicados.SolicitudActualizarEvent, AddressOf NotifySomePropertiesMightHaveChanges
    End Sub

    Sub New(predicates As IEnumerable(Of IQueryPredicateBase))
        Me.New
        SubPredicates = predicates
    End Sub

    Sub New(c As ISydadexConsulta)
        Me.New(c?.Predicates)
    End Sub

    ''' <summary>
    ''' A null expression leaves an empty AND group. Otherwise the union follows the expression, and
    ''' each listed predicate is converted and added.
    ''' </summary>
    Sub New(m As IExpression)
        Me.New
        If m IsNot Nothing Then
            UnionType = If(m.IsMultiPredicateOr, TiposUnionFiltros.Or, TiposUnionFiltros.And)
            For Each p In m.PredicateList
                Predicados.AddPredicate(Predicate.CreatePredicate(p))
            Next
        End If
    End Sub
#End Region

#Region "PROPIEDADES"

    ''' <summary>
    ''' The cast holds because the constructor always creates the base collection as Predicados.
    ''' </summary>
    Public Shadows ReadOnly Property Predicados As Predicados
        Get
            Return CType(MyBase.Predicados, Predicados)
        End Get
    End Property
#End Region

#Region "FILTROS"
    Public Overrides Function SydadexSql() As String
        Return UnionType.ConcatFilters(EnabledPredicates)
    End Function

    Public Function SydadexSqlThatAppliesTo(consultaFiltrada As Query) As String
        If consultaFiltrada Is Nothing Then Throw New NullReferenceException(Language.Literals.NullQueryParameterExceptionMessage)
        Return UnionType.ConcatFilters(PredicatesCompatiblesWith(consultaFiltrada))
    End Function

    Public Function PredicatesCompatiblesWith(consultaFiltrada As Query) As IEnumerable(Of PredicateBase)
        ' Only enabled predicates are checked, so a disabled one never reaches the query's
        ' compatibility test.
        Return EnabledPredicates.Where(Function(p) consultaFiltrada.EsCompatibleCon(p))
    End Function

    Public Function EnabledPredicates() As IEnumerable(Of PredicateBase)
        ' A group with no enabled predicate writes no condition, so it is left out too.
        Return Predicados.Where(Function(p) p.IsEnabled AndAlso (TypeOf p IsNot MultiPredicate OrElse CType(p, MultiPredicate).EnabledPredicates.Any))
    End Function

#End Region

#Region "FORMATO LEGIBLE"
    Public Overrides Function ToReadableString() As String
        Dim pr As IEnumerable(Of String) = Predicados.Select(Function(pred) $"{pred.ToReadableString()}").ToList
        Return AddInvertedIconIfNeeded(JoinReadableStrings(pr))
    End Function

    Public Overrides Function ToShortReadableString() As String
        Dim pr As IEnumerable(Of String) = Predicados.Select(Function(pred) $"{pred.ToShortReadableString()}").ToList
        Return AddInvertedIconIfNeeded(JoinReadableStrings(pr))
    End Function

    Private Function JoinReadableStrings(predicadosLegibles As IEnumerable(Of String)) As String
        ' With two or more items, each is parenthesized so nested groups keep their meaning. For
        ' example, "a" and "b" under AND read as "(a)", the AND literal, then "(b)".
        If predicadosLegibles.Count > 1 Then predicadosLegibles = predicadosLegibles.Select(Function(p) $"({p})")?.ToList
        Dim lit As String = If(UnionType = TiposUnionFiltros.And, Language.Literals.AndLowerCase, Language.Literals.OrLowerCase)
        Return String.Join($" {lit} ", predicadosLegibles)
    End Function
#End Region

#Region "ALTAS PREDICADOS ESPECÍFICOS"
    Private Function CreateFilterColumn(col As QueryColumn, value As Object, op As OperatorType) As PredicateBase
        ' Equal and Distinct cannot compare against DBNull, so they become the null-or-empty
        ' tests. Other operators keep their original form.
        If value Is DBNull.Value Then
            If op = OperatorType.Equal Then
                op = OperatorType.IsNullOrEmpty
            ElseIf op = OperatorType.Distinct Then
                op = OperatorType.IsNotNullNiEmpty
            End If
        End If

        ' In the operator pattern, {0} is the column expression with guids and {1} is the value in
        ' SQL format; the parentheses keep a column of an OR, AND or NOT one operand.
        Return Predicate.CreatePredicate(
            String.Format(op.Pattern(), $"({col.SydadexExpression.SydadexSqlWithGuids})", ExtensionesGenerales.ObjectToSqlFormat(value)).ToExpression(Catalog)
            )
    End Function

    Public Sub FilterColumn(col As QueryColumn, value As Object, op As OperatorType)
        ' The value narrows the rows: an OR filter becomes a group of its own, joined with it by AND, as read back from its SDL.
        If UnionType = TiposUnionFiltros.Or AndAlso Predicados.Count > 1 Then SubPredicates = {New MultiPredicate(Predicados) With {.UnionType = UnionType}}
        UnionType = TiposUnionFiltros.And
        Predicados.Add(CreateFilterColumn(col, value, op))
    End Sub

    ''' <summary>
    ''' Unlike FilterColumn, this leaves the union unchanged and limits the new predicate to the
    ''' sheet with the given guid.
    ''' </summary>
    Public Sub FilterColumnInSheet(col As QueryColumn, value As Object, op As OperatorType, sheetGuid As String)
        Dim pred As PredicateBase = CreateFilterColumn(col, value, op)
        pred.SheetsFiltered = {sheetGuid}
        Predicados.Add(pred)
    End Sub
#End Region

End Class
