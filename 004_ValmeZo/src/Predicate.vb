' Models one comparison: a left side held in Value, an operator, and right-hand expressions in
' Expresiones, plus a WhereClause that is exposed as the left part's predicates. The
' CreatePredicate factories build instances from a business item, from a filtered object with its
' values, or from a parsed expression, and each constructor picks the operator and fills
' Expresiones. The Operator property reports Nothing for predefined predicates, and each time it
' is set it asks Expresiones to adapt to the new operator. SydadexSql fills the operator's pattern
' with the left side and the values. ToReadableString, ToShortReadableString and
' ExpresionesComoString build the text shown to users.
Imports Sydadex.Sql

''' <summary>
''' Cuando hay más de un objeto en la izquierda del predicado cono por ejemplo [Provincia].[Provincia] Like X
''' LeftPart:[Provincia].[Provincia] Operator:Like Value:X
''' </summary>
Public Class Predicate
    Inherits PredicateBase
    Implements IQueryPredicate

    ''' <summary>
    ''' The type checks run in order, so an object matching more than one type takes the first
    ''' match. Anything that matches none of them yields Nothing.
    ''' </summary>
    Public Shared Function CreatePredicate(o As Object) As PredicateBase

        If TypeOf o Is ICommonBusinessItem Then Return CreatePredicate(CType(o, ICommonBusinessItem))
        If TypeOf o Is ObjetoFiltrado Then Return CreatePredicate(CType(o, ObjetoFiltrado))
        If TypeOf o Is IExpression Then Return CreatePredicate(CType(o, IExpression))
        Return Nothing
    End Function

    Public Shared Function CreatePredicate(o As ICommonBusinessItem) As PredicateBase
        Return New Predicate(o)
    End Function

    Public Shared Function CreatePredicate(o As ObjetoFiltrado) As PredicateBase
        Return New Predicate(o)
    End Function

    Public Shared Function CreatePredicate(p As IExpression) As PredicateBase
        ' Only a multi-predicate expression becomes a MultiPredicate; every other expression
        ' becomes a single Predicate.
        If p.IsMultiPredicate Then
            Return New MultiPredicate(p)
        Else
            p.IsPredicate()
            Return New Predicate(p)
        End If
    End Function

#Region " Propiedades "


    ''' <summary>
    ''' Esto no debería estar accesible en la interfaz a no ser que tenga mucho sentido.
    ''' </summary>
    ''' <remarks></remarks>
    Public Property Expressions As IEnumerable(Of IExpression) Implements IQueryPredicate.Expressions
        Get
            Return Expresiones
        End Get
        Set(value As IEnumerable(Of IExpression))
            Expresiones.AsignarExpresiones(value)
        End Set
    End Property

    ''' <summary>
    ''' Owned by this predicate. The Expressions property reads this instance and assigns into it,
    ''' but never replaces it.
    ''' </summary>
    Public Property Expresiones As New Expresiones(Me)

#End Region

#Region " Métodos "

    Public Overrides Sub ChangeCatalog(newCatalog As ICommonCatalog)
        MyBase.ChangeCatalog(newCatalog)
        ' The base moves this predicate to the new catalog first, then each right-hand expression
        ' follows.
        Expresiones.ForEach(Sub(exp) exp.ChangeCatalog(newCatalog))
    End Sub

#End Region

#Region " Constructores "

    ''' <summary>
    ''' Every constructor chains here, so each predicate starts with an empty MultiPredicate as
    ''' WhereClause and with the Selector filter type.
    ''' </summary>
    Public Sub New()
        WhereClause = New MultiPredicate
        FilterType = FilterType.Selector
    End Sub

#End Region

#Region " Predicate Creator "

    ''' <summary>
    ''' A measure on the left side gets 0.0 as its starting value; any other left side gets
    ''' SelectAll.Value.
    ''' </summary>
    Public Sub AddDefaultExpression()
        If EsPredicadoDeIndicador() Then
            Expresiones.AddNewExpression(New SydadexExpression(0.0))
        Else
            Expresiones.AddNewExpression(New SydadexExpression(SelectAll.Value))
        End If
    End Sub

    ''' <summary>
    ''' Reads _Operator rather than Operator because the Operator getter itself calls this check. A
    ''' predefined predicate therefore reports Nothing as its operator while _Operator keeps the
    ''' stored value.
    ''' </summary>
    Public Function EsPredicadoPredefinido() As Object
        ' Only the condition item alone: compared with a value or checked for NULL it keeps its operator.
        Return BusinessItem IsNot Nothing AndAlso BusinessItem.EsFiltro AndAlso Expresiones.Count = 0 AndAlso
            Not {OperatorType.EsNulo, OperatorType.NoEsNulo}.Contains(_Operator)
    End Function

    Public Function EsPredicadoDeIndicador() As Boolean
        Return Me.LeftOperand.IsMeasure(FindEngineContext())
    End Function

    Private _Operator As OperatorType = OperatorType.Equal
    ''' <summary>
    ''' The setter stores the new value first, because the predefined check that follows reads
    ''' _Operator. Expresiones is adapted last, after Value may have been cleared.
    ''' </summary>
    Public Property [Operator] As OperatorType Implements IQueryPredicate.Operator
        Get
            If EsPredicadoPredefinido() Then
                Return Nothing
            Else
                Return _Operator
            End If
        End Get
        Set(value As OperatorType)
            _Operator = value

            ' Quitar el valor si es un predicado predefinido
            If EsPredicadoPredefinido() AndAlso value <> Nothing Then
                Me.Value = Nothing
            End If

            Expresiones.AdaptarColeccionSegunOperador()
        End Set
    End Property

#Region " ***************************************************************** "

    ''' <summary>
    ''' When the item's definition is a measure, the predicate starts as Mayor with a single 0.0
    ''' value instead of the default Equal with no values.
    ''' </summary>
    Public Sub New(obj As ICommonBusinessItem)
        Me.New()
        Me.Value = obj

        Dim dv = obj.Definition
        If dv.IsMeasure(FindEngineContext()) Then
            Me.Operator = OperatorType.Mayor
            Me.Expresiones.AddNewExpression(New SydadexExpression(0.0))
        End If
    End Sub

    ''' <summary>
    ''' The filter values decide the operator. Exactly one DBNull gives NoEstaRelleno, and
    ''' Expresiones keeps whatever the business-item constructor added. Exactly one other value
    ''' gives Equal. Zero or several values give Contains. In both of the last two cases the values
    ''' are copied in. Example: Filtros {"A","B"} gives Contains with two expressions.
    ''' </summary>
    Public Sub New(objf As ObjetoFiltrado)
        Me.New(objf.Objeto)
        If objf.Filtros.Count = 1 AndAlso objf.Filtros.Single Is DBNull.Value Then
            Me.Operator = OperatorType.NoEstaRelleno
        Else
            If objf.Filtros.Count = 1 Then
                Me.Operator = OperatorType.Equal
            Else
                Me.Operator = OperatorType.Contains
            End If
            Me.Expresiones.AsignarExpresiones(objf.Filtros)
        End If

    End Sub

    Public Sub New(p As IExpression)
        Me.New()
        ' Crear el predicate
        If p.LeftOperand IsNot Nothing Then
            Value = p.LeftOperand
        ElseIf Not p.IsPredicateIsInSubquery Then
            Value = p
        End If
        Me.Operator = p.PredicateOperator
        ' The right side depends on the form. A between form adds its two bounds in order, a THAT
        ' form adds one nested MultiPredicate, and either subquery form adds its single subquery.
        ' IN and string-list comparisons add one expression per list item. Any other form adds its
        ' right operand only when there is one.
        If p.IsPredicateBetween Then
            Expresiones.AddNewExpression(p.RightOperandBetween1)
            Expresiones.AddNewExpression(p.RightOperandBetween2)
        ElseIf p.IsPredicateThat Then
            Expresiones.AddNewExpression(New MultiPredicate(p.PredicateThat))
        ElseIf p.IsPredicateInSubquery Then
            Expresiones.AddNewExpression(p.InSubquery)
        ElseIf p.IsPredicateIsInSubquery Then
            Expresiones.AddNewExpression(p.IsInSubquery)
        ElseIf p.IsPredicateIn OrElse p.IsStringComparisionListPredicate Then
            ' Alimentar la lista de literales con la lista formada 
            For Each li As IExpression In p.ExpressionListItems
                Expresiones.AddNewExpression(li)
            Next
        Else
            If p.RightOperand IsNot Nothing Then Expresiones.AddNewExpression(p.RightOperand)
        End If
    End Sub

    ''' <summary>
    ''' Formats values with the business item's display pattern, or with {0} when there is no item.
    ''' Subquery operators show the query's column aliases, plus its predicates through
    ''' ParameterFilteredByParameter when those are not empty. EsQue shows the nested predicate's
    ''' text. EsEntre puts the first and last values into ParameterAndParameter. Any other operator
    ''' joins all values with ", ". Example: three values a, b, c under Equal give "a, b, c".
    ''' </summary>
    Public ReadOnly Property ExpresionesComoString As String
        Get
            If Expresiones.Count = 0 Then
                Return String.Empty
            Else
                Dim format As String
                If BusinessItem IsNot Nothing Then
                    format = BusinessItem.DisplayFormat(FindEngineContext()).DisplayFormatToFormatPattern
                Else
                    format = "{0}"
                End If
                ' This query is deferred. The cast to SydadexExpression only runs in the
                ' between and list branches, never for subquery or EsQue expressions.
                Dim valores As IEnumerable(Of String) = From e As SydadexExpression In Expresiones
                                                         Select e.ValorToString(format)
                If Me.Operator.EsSubConsulta Then
                    ' Single throws unless Expresiones holds exactly one item, and the cast
                    ' requires that item to be a Query.
                    Dim consulta As Query = CType(Expresiones.Single, Query)
                    Dim columnas As IEnumerable(Of String) = consulta.Columns.Select(Function(c) c.Alias)
                    Dim predicados As String = consulta.Predicates.ToReadableString
                    Dim valoresColumna As String = String.Join(", ", columnas)
                    If predicados.IsNullOrEmpty Then
                        Return valoresColumna
                    Else
                        Return String.Format(Language.Literals.ParameterFilteredByParameter, valoresColumna, predicados)
                    End If
                Else
                    If Me.Operator.EsQue Then
                        Return CType(Expresiones.Single, MultiPredicate).ToReadableString
                    Else
                        If Me.Operator.EsEntre Then
                            ' With a single value, both slots receive that same value.
                            Return String.Format(Language.Literals.ParameterAndParameter, valores.FirstOrDefault, valores.LastOrDefault)
                        Else
                            Return String.Join(", ", valores)
                        End If
                    End If
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Writes Value as Sydadex SQL, lets the catalog add guids, and turns the text back into an
    ''' expression bound to the catalog. Setting it stores the expression directly in Value.
    ''' </summary>
    Private Property LeftPart As IExpression Implements IQueryPredicate.LeftPart
        Get
            If Value IsNot Nothing Then
                Return Catalog.AddGuids(ExtensionesGenerales.ObjectToSqlFormat(Value)).ToExpression(Catalog)
            Else
                Return Nothing
            End If
        End Get
        Set(value As IExpression)
            Me.Value = value
        End Set
    End Property

    ''' <summary>
    ''' A missing or empty WhereClause reads as Nothing rather than an empty list. Setting it builds
    ''' a new MultiPredicate from the given predicates.
    ''' </summary>
    Private Property LeftPartPredicates As IEnumerable(Of IQueryPredicateBase) Implements IQueryPredicate.LeftPartPredicates
        Get
            If (WhereClause Is Nothing OrElse WhereClause.SubPredicates.Count = 0) Then Return Nothing
            Return WhereClause.SubPredicates
        End Get
        Set(value As IEnumerable(Of IQueryPredicateBase))
            WhereClause = New MultiPredicate(value)
        End Set
    End Property

    ''' <summary>
    ''' Slot 0 of the pattern takes the left side. Slot 1 takes the comma-joined values, or an empty
    ''' string when there are none. For Entre, slots 1 and 2 take the first and last value instead.
    ''' Example: Entre with SQL values 10, 20, 30 fills 10 and 30, and Equal with 'x' and 'y' fills
    ''' 'x','y'. Entre with no values falls through to the empty-string branch.
    ''' </summary>
    Public Overrides Function SydadexSql() As String

        Dim valor As String
        ' A condition on the left, ([a] = 'x' OR [b]) = v or (NOT [a]) IS NULL, keeps its parentheses.
        Dim HuecoIzquierdo As String = If(If(TryCast(Value, ExpressionNode)?.Level, 8) < 5, $"({MyBase.SydadexSql()})", MyBase.SydadexSql())
        ' Null checks take no value: the pattern gets the left side only.
        If {OperatorType.EsNulo, OperatorType.NoEsNulo}.Contains(Me.Operator) Then
            valor = String.Format(Me.Operator.Pattern, HuecoIzquierdo)
        ElseIf Me.Value Is Nothing Then
            ' A predicate with no left side still produces text, with *** in place of the whole
            ' comparison.
            valor = "***"
        Else
            Dim ValoresSql As List(Of String) = Me.ValoresEnSql.ToList
            If (Me.Operator = OperatorType.Entre And ValoresSql.Count > 0) Then
                valor = String.Format(Me.Operator.Pattern, HuecoIzquierdo, ValoresSql.First, ValoresSql.Last)
            Else
                If ValoresSql.Count = 0 Then
                    valor = String.Format(Me.Operator.Pattern, HuecoIzquierdo, String.Empty)
                Else
                    Dim ValoresSqlSeparadosComa As String = String.Join(",", ValoresSql)
                    valor = String.Format(Me.Operator.Pattern, HuecoIzquierdo, ValoresSqlSeparadosComa)
                End If
            End If
        End If
        Return valor
    End Function

#End Region

#End Region

    Public Function LeftPartLegible() As String
        Return MyBase.ToReadableString()
    End Function

    ''' <summary>
    ''' A subquery with no left text reads as the Filter literal plus the subquery's
    ''' DimensionesUtiles aliases. THAT, or a subquery with left text, reads as Filter plus the left
    ''' text. Any other operator gives "left operator values", with the description lowercased. An
    ''' Operator of Nothing, as a predefined predicate reports, leaves just the left text. The
    ''' inverted marker is added last.
    ''' </summary>
    Public Overrides Function ToReadableString() As String
        Dim leftStr As String = LeftPartLegible()
        Dim comparisonPartString As String = String.Empty
        If Me.Operator.EsSubConsulta AndAlso leftStr.IsNullOrEmpty Then
            Dim wherePartStr As String = CType(Expresiones.Single, Query).Columns.DimensionesUtiles.Select(Function(col) col.Alias).Join(", ")
            comparisonPartString = String.Format("{0} {1}", Language.Literals.Filter, wherePartStr)
        ElseIf Me.Operator.EsQue OrElse Me.Operator.EsSubConsulta Then
            comparisonPartString = String.Format("{0} {1}", Language.Literals.Filter, leftStr)
        ElseIf Me.Operator <> Nothing Then
            Dim operatorString As String = Me.Operator.Description?.ToLowerInvariant
            Dim valuesString As String = ExpresionesComoString
            comparisonPartString = String.Format("{0} {1} {2}", leftStr, operatorString, valuesString)
        Else
            comparisonPartString = leftStr
        End If
        Return AddInvertedIconIfNeeded(comparisonPartString)
    End Function


    ''' <summary>
    ''' Applies only to Equal and Contains. Numeric or Boolean items show the left text before the
    ''' values. Other items show only the values, or ParameterEmpty around the left text when the
    ''' single value is an empty string not drawn from SQL variables. Other operators fall back to
    ''' ToReadableString, which adds its own inverted marker.
    ''' </summary>
    Public Overrides Function ToShortReadableString() As String
        Dim posibleOpcion As String = String.Empty
        If Me.Operator = OperatorType.Equal Or Me.Operator = OperatorType.Contains Then
            If BusinessItem IsNot Nothing AndAlso (BusinessItem.GetDataType.IsNumericType Or BusinessItem.GetDataType Is GetType(Boolean)) Then
                posibleOpcion = String.Format("{0} {1}", LeftPartLegible(), ExpresionesComoString)
            Else
                If Expresiones.Count = 1 AndAlso
                    Not Expresiones.Single.IsUsingSqlVariables AndAlso
                    String.Empty.IsEqual(Expresiones.Single.GetExpressionValue) Then
                    posibleOpcion = String.Format(Language.Literals.ParameterEmpty, LeftPartLegible())
                Else
                    posibleOpcion = ExpresionesComoString
                End If
            End If
            Return AddInvertedIconIfNeeded(posibleOpcion)
        End If
        Return Me.ToReadableString()
    End Function

    ''' <summary>
    ''' Valores del predicado formateados como Strings de SydadexSQL
    ''' </summary>
    Private Iterator Function ValoresEnSql() As IEnumerable(Of String)
        ' When Expresiones is Nothing, no values are yielded, so SydadexSql treats the predicate
        ' as having an empty value list.
        If Expresiones Is Nothing Then Return
        For Each v In Expresiones
            ' A condition as the value, [a] = ([b] = 'x') or [a] = (NOT [b]), keeps its parentheses; THAT writes its own.
            Dim condicion = (TypeOf v Is PredicateBase AndAlso Not Me.Operator.EsQue) OrElse If(TryCast(v.Value, ExpressionNode)?.Level, 8) < 5
            Yield If(condicion, $"({v.SydadexSql})", v.SydadexSql)
        Next
    End Function

End Class
