' Extension methods that type, format, name and evaluate an IExpression against an EngineContext.
' VariableExpression resolves engine variables, and DataType, DefaultStringFormat and
' IsVariableName all go through it, so a variable name stands for its bound value. Each Evaluate
' overload ends in the expression's own Evaluate, which gets the engine's ExpressionDictionary and
' a callback that runs nested queries on the same engine. DiccionarioDeTipos is module-wide state
' that caches column types found by catalog queries.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeExpression

#Region "Cache"
    ''' <summary>
    ''' Usado para definir el key del diccionario (evitar colisiones)
    ''' </summary>
    Public Function ConsultaPredeterminadaParaListaValores(exp As IExpression) As String
        ' The generated SQL doubles as the DiccionarioDeTipos key, so expressions with the same
        ' SydadexSql over same-named catalogs share one cached type.
        Return $"SELECT {exp.SydadexSql} FROM DATABASE {exp.Catalog.Name.EncorchetaSiToca} ORDER BY 1"
    End Function

    ''' <summary>
    ''' Maps that query text to the type of its first result column. It is thread-safe, and nothing
    ''' here removes an entry, so a type once found stays cached.
    ''' </summary>
    Friend DiccionarioDeTipos As New Concurrent.ConcurrentDictionary(Of String, Type)

    ''' <summary>
    ''' Descubre el tipo de datos de la expresión haciendo uso del modelo de datos.
    ''' </summary>
    <Extension>
    Public Function DataType(exp As IExpression, engine As EngineContext) As Type
        ' The branches are tried in order. A predicate therefore reports its left operand's type
        ' rather than Boolean, and a catalog query runs only when no earlier source applies.
        If exp Is Nothing Then
            Return GetType(Object)

        ElseIf exp.IsPredicate AndAlso exp.LeftOperand IsNot Nothing Then
            Return exp.LeftOperand.DataType(engine)

        ElseIf exp.BusinessItem IsNot Nothing Then
            Return exp.BusinessItem.Cast(Of ICommonBusinessItem).GetDataType

        ElseIf exp.IsConstant Then
            Return exp.ConstantValue.GetType

            'Si es el nombre de una variable, va recursivo:
        ElseIf exp.IsVariableName(engine) Then
            ' The bound value is itself typed through DataType, so a variable bound to another
            ' variable name is followed one step at a time.
            Return exp.VariableExpression(engine).DataType(engine)

        ElseIf exp.Catalog Is Nothing Then
            Return GetType(Object)

        Else
            Try 'Descubre el tipo, consultando el catálogo:
                Dim sql = ConsultaPredeterminadaParaListaValores(exp)
                ' On a miss, the factory asks the catalog for the query's schema and takes the
                ' first column's type. ConcurrentDictionary may run the factory more than once for
                ' a key under concurrent calls.
                Return DiccionarioDeTipos.GetOrAdd(sql,
                    Function(key)
                        Dim dt = exp.Catalog.Cast(Of ICommonCatalog).GetSchema(sql)
                        DiccionarioDeTipos.TryAdd(sql, dt.Columns(0).DataType)
                        Return dt.Columns(0).DataType
                    End Function)
            Catch ex As Exception
                ' Any failure, such as a query the catalog rejects, gives Object and caches
                ' nothing, so a later call retries the query.
                Return GetType(Object)
            End Try
        End If
    End Function
#End Region

    <Extension()>
    Public Function DisplayFormat(exp As SydadexExpression, engine As EngineContext) As String
        If exp.BusinessItem IsNot Nothing Then
            Return exp.BusinessItem.DisplayFormat(engine)
        Else
            Return exp.DefaultStringFormat(engine)
        End If
    End Function

    ''' <inheritdoc cref="Type.DefaultStringFormat"/>
    <Extension()>
    Public Function DefaultStringFormat(exp As IExpression, engine As EngineContext) As String
        If exp.IsBusinessItem Then
            Return exp.BusinessItem.Cast(Of ICommonBusinessItem).DisplayFormat(engine)

        ElseIf exp.IsVariableName(engine) Then
            Return exp.VariableExpression(engine).DefaultStringFormat(engine)

        Else
            Return exp.DataType(engine).DefaultStringFormat
        End If
    End Function

    <DebuggerHidden>
    <Extension()>
    Public Function TryEvaluate(Of T)(expr As IExpression, engine As EngineContext) As T
        ' Every exception becomes Nothing, which for a value type T is its default, so a failed
        ' evaluation to Integer reads as 0.
        Try
            Return Evaluate(Of T)(expr, engine)
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    <Extension()>
    Public Function Evaluate(Of T)(expr As IExpression, engine As EngineContext) As T
        If expr Is Nothing Then Return Nothing
        Dim evaluato = Evaluate(expr, engine)
        Return CType(GetType(T).CreateFrom(evaluato, Nothing), T)
    End Function

    <Extension()>
    Public Function Evaluate(expr As IExpression, engine As EngineContext) As Object
        ' With no engine, a Nothing dictionary is passed. Nested queries are executed with the
        ' same engine, including when it is Nothing.
        Return expr.Evaluate(engine?.ExpressionDictionary,
                             Function(query As ISydadexConsulta)
                                 Return query.Execute(engine)
                             End Function)
    End Function

    <DebuggerHidden>
    <Extension()>
    Public Function Evaluate(Of T)(expr As IExpression(Of T), engine As EngineContext) As T
        ' Only a DataTable target takes the path below. Any other T is handed to the IExpression
        ' overload, which evaluates the expression and converts the value.
        If Not GetType(T) Is GetType(DataTable) Then Return Evaluate(Of T)(expr.Cast(Of IExpression), engine)

        ' The expression must be an IExpressionOfValue here, or DirectCast throws. A missing query
        ' gets one more chance after engine variables are substituted.
        Dim source = DirectCast(expr, IExpressionOfValue).Expression
        Dim query = source.Query
        If query Is Nothing Then
            source = source.Simplify(engine)
            query = source.Query
        End If

        If query Is Nothing Then
            Dim result = source.Evaluate(engine)
            If TypeOf result Is DataTable Then Return DirectCast(result, T)
            ' A DataTable result is returned as is. A String result is tried as query text, and a
            ' failed conversion leaves the query Nothing, so the result is Nothing cast to T.
            If TypeOf result Is String Then query = CType([Try](Of Object)(Function() GetType(ISydadexConsulta).CreateFrom(result, Nothing), Nothing), ISydadexConsulta)
        End If

        Return If(query?.Execute(engine), Nothing).Cast(Of T)
    End Function


    <DebuggerHidden>
    <Extension()>
    Public Function EvaluateList(Of T)(expr As IExpression, dt As DataTable, engine As EngineContext) As List(Of T)
        ' Evaluates once per row, in row order, with each row binding its own column values.
        Return dt.DataRows.
                 Select(Function(row) expr.Evaluate(Of T)(row, engine)).
                 ToList
    End Function

    <DebuggerHidden>
    <Extension()>
    Public Function Evaluate(Of T)(expr As IExpression, row As DataRow, jobEngine As EngineContext) As T

        If expr Is Nothing Then Return Nothing
        If row Is Nothing Then Return expr.Evaluate(Of T)(jobEngine)

        ' Row columns are substituted first through Simplify. Whatever they leave unresolved is
        ' then evaluated against the engine.
        Dim recordDictionary = row.ToExpressionDictionary

        Try
            Return expr.
                   Simplify(recordDictionary).
                   Evaluate(Of T)(jobEngine)
        Catch ex As Exception
            Throw
        End Try
    End Function

    <Extension()>
    Public Function IsVariableName(exp As IExpression, engine As EngineContext) As Boolean
        Return exp.VariableExpression(engine) IsNot Nothing
    End Function

#Region "Simplify"
    <Extension()>
    Public Function VariableExpression(exp As IExpression, engine As EngineContext) As IExpression
        ' The name is looked up first without its leading @ signs, then exactly as written:
        ' "@Fecha" tries "Fecha" before "@Fecha". A bound value that is not already an expression
        ' is wrapped by SydadexConvert.CreateExpression.
        If exp.IsVariableName AndAlso
            engine?.ContainsKey(exp.VariableName.TrimStart("@"c)) Then

            Dim ifExists = engine.GetIfExists(exp.VariableName.TrimStart("@"c))
            Return If(TypeOf ifExists Is IExpression,
                       ifExists,
                       SydadexConvert.CreateExpression(ifExists)
                      )

        ElseIf exp.IsVariableName AndAlso
            engine?.ContainsKey(exp.VariableName) Then

            Dim ifExists = engine.GetIfExists(exp.VariableName)
            Return If(TypeOf ifExists Is IExpression,
                       ifExists,
                       SydadexConvert.CreateExpression(ifExists)
                      )

        Else
            Return Nothing
        End If
    End Function

    <Extension()>
    Public Function Simplify(exp As IExpression, engine As EngineContext) As IExpression
        If engine Is Nothing Or exp Is Nothing Then Return exp
        Return exp?.Simplify(engine.ExpressionDictionary)
    End Function
#End Region

    <Extension()>
    Public Function IsMeasure(exp As IExpression, engine As EngineContext) As Boolean
        If exp Is Nothing Then Return False
        ' The check runs on the simplified expression, so a variable bound to a measure is seen as
        ' a measure.
        Return exp.Simplify(engine).IsMeasure
    End Function

    <Extension()>
    Public Function Combine(dictionaries As IEnumerable(Of ExpressionDictionary)) As ExpressionDictionary
        ' On duplicate keys the first dictionary in the sequence wins: {A:1} then {A:2, B:3}
        ' combine to {A:1, B:3}. An empty sequence gives an empty dictionary.
        Dim _allValues As New ExpressionDictionary
        For Each _expressionDic In dictionaries
            For Each key In _expressionDic.Keys
                If Not _allValues.ContainsKey(key) Then
                    _allValues.Add(key, _expressionDic(key))
                End If
            Next
        Next
        Return _allValues
    End Function

    <Extension()>
    Public Function IsStringEmpty(expr As IExpression) As Boolean
        ' Only a result equal to String.Empty counts; a whitespace string does not.
        Return expr.Evaluate.Equals(String.Empty)
    End Function

    ''' <summary>
    ''' Indica si la expresión codifica la constante [DBNull]
    ''' </summary>
    ''' <param name="expr"></param>
    ''' <returns></returns>
    <Extension>
    Public Function IsDbNull(expr As IExpression) As Boolean
        Return expr.Evaluate.Equals(DBNull.Value)
    End Function

    <Extension()>
    Public Function AutomaticNameForCubeItem(expression As IExpression) As String
        ' Only business items have an automatic name; any other expression throws
        ' NotImplementedException.
        If expression.IsBusinessItem Then
            Return expression.BusinessItem.Name

        Else
            Throw New NotImplementedException
        End If
    End Function

    <Extension()>
    Public Function ToFriendlyString(exp As IExpression) As String
        ' Queries are shown as a fixed placeholder instead of their text; everything else is
        ' flattened to one line.
        If TypeOf exp Is Query Then
            Return "[QUERY](...)"
        Else
            Return exp.ToString.EnUnaLinea
        End If
    End Function

    <Extension()>
    Public Function IsUsingSqlVariables(exp As IExpression) As Boolean
        Return exp.SqlVariables.Count > 0
    End Function

    <Extension()>
    Public Function ExtractVariableName(exp As IExpression) As String
        If exp.IsVariableName Then
            Return exp.VariableName.TrimStart("@"c)
        Else
            Return Nothing
        End If
    End Function

#Region "AutomaticNameFor[StrategyBase]Column"


    <Extension()>
    Public Function AutomaticNameForColumn(exp As IExpression, cat As ICommonCatalog, context As EngineContext) As String
        ' Tries each OperationsWithCustomName value in enumeration order and stops at the first
        ' pattern the SQL text matches. Each captured part is named by evaluating NameOf(part),
        ' and those names fill the placeholders of that value's description.
        Dim sintaxisExp = exp.SydadexSql

        'Primero -> se intenta resolver de forma especial re-conociendo el patrón de función:
        For Each operationWithName As OperationsWithCustomName In GetEnumerationValues(GetType(OperationsWithCustomName))
            Dim patternAttribute = operationWithName.GetEnumAttributeOnce(Of PatternAttribute)
            Dim pattern = patternAttribute.Pattern
            Dim parts = sintaxisExp.UnFormat(pattern, True)

            If parts.IsNotNullOrEmpty Then
                Dim descriptionAttribute = operationWithName.DescriptionAttribute
                Dim expandedArguments = parts.Select(Function(item) $"NameOf({item})".ToExpression(cat).Evaluate(context)).ToArray
                Return String.Format(descriptionAttribute, expandedArguments)
            End If
        Next

        'Sino se puede resolver así, delega la tarea sacando un Evaluate de "NameOf(Sintaxis de la expresión)"
        Dim solver = $"NameOf({sintaxisExp})".TryToExpression(cat)
        Return If(solver Is Nothing,
                  "<-->",
                  solver.Evaluate(context).ToString)
    End Function
#End Region

    ''' <summary>
    ''' Evalua la expresión y atrapa cualquier error, dejando un mensaje particular en el session info.
    ''' Esto aplica en los casos en que se usa esta función para evaluar identificadores de Cubes, de Formulas, etc.
    ''' </summary>
    <DebuggerHidden>
    <Extension>
    Public Function TryEvaluate(expr As IExpression, Optional dic As ExpressionDictionary = Nothing) As Object
        Return [Try](Function() expr.Evaluate(dic))
    End Function

End Module
