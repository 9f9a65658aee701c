Imports System.Linq.Expressions
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Builds a filter lambda (a => a.Key op Value ...) over the properties of Type from
    ''' key/value pairs. A value may start with an operator (=, &lt;&gt;, !=, &lt;, &gt;, &lt;=,
    ''' &gt;=, *) and is converted to the property's type.
    ''' </summary>
    Public MustInherit Class LambdaFromDictionary

        ''' <summary>The type whose properties the pairs name.</summary>
        Public Property Type As Type

        Protected Sub New()
        End Sub

        Protected Sub New(type As Type)
            Me.Type = type
        End Sub

        Public MustOverride Function Expression(keyValuePairs As IEnumerable(Of KeyValuePair(Of String, String))) As Expression

        ''' <summary>The comparison of the parameter's property named key with value.</summary>
        Protected Function LambdaOperator(value As String, key As String, parameter As ParameterExpression) As Expression
            Dim member As Expression = Expressions.Expression.PropertyOrField(parameter, key)
            Dim op = "="
            For Each candidate In {"<>", "!=", "<=", ">=", "=", "<", ">", "*"}
                If value IsNot Nothing AndAlso value.StartsWith(candidate) Then
                    op = candidate
                    value = value.Substring(candidate.Length).Trim
                    Exit For
                End If
            Next
            If op = "*" Then
                ' Contains, on the text of the property.
                Dim text = Expressions.Expression.Call(member, GetType(Object).GetMethod("ToString"))
                Return Expressions.Expression.Call(text, GetType(String).GetMethod("Contains", {GetType(String)}), Expressions.Expression.Constant(value))
            End If
            Dim target = If(Nullable.GetUnderlyingType(member.Type), member.Type)
            Dim constant As Object = If(value Is Nothing, Nothing, If(target.IsEnum, [Enum].Parse(target, value, True), System.Convert.ChangeType(value, target, Globalization.CultureInfo.InvariantCulture)))
            Dim right = Expressions.Expression.Convert(Expressions.Expression.Constant(constant, target), member.Type)
            Select Case op
                Case "<>", "!=" : Return Expressions.Expression.NotEqual(member, right)
                Case "<" : Return Expressions.Expression.LessThan(member, right)
                Case ">" : Return Expressions.Expression.GreaterThan(member, right)
                Case "<=" : Return Expressions.Expression.LessThanOrEqual(member, right)
                Case ">=" : Return Expressions.Expression.GreaterThanOrEqual(member, right)
                Case Else : Return Expressions.Expression.Equal(member, right)
            End Select
        End Function

        ''' <summary>
        ''' The lambda joined to the one built so far (AndAlso when both exist); with quote the
        ''' result is quoted for use as a query argument.
        ''' </summary>
        Protected Function Convert(lambda As LambdaExpression, current As Expression, quote As Boolean) As Expression
            Dim result As Expression = lambda
            If TypeOf current Is LambdaExpression Then
                Dim previous = DirectCast(current, LambdaExpression)
                Dim body = Expressions.Expression.AndAlso(previous.Body, Expressions.Expression.Invoke(lambda, previous.Parameters))
                result = Expressions.Expression.Lambda(body, previous.Parameters)
            End If
            Return If(quote, Expressions.Expression.Quote(result), result)
        End Function
    End Class
End Namespace
