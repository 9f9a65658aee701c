' Builds a one-parameter lambda from a single key/value pair, passing the value and key to
' LambdaOperator and the finished lambda to the base class's Convert.
Imports System.Collections.Generic, System.Linq.Expressions, System.Reflection

Partial Public Class LambdaFromOneLevelDictionary
	Inherits LambdaFromDictionary

	Public Overrides Function Expression(keyValuePairs As IEnumerable(Of KeyValuePair(Of String, String))) As Expression
		Dim parameter As ParameterExpression = Expression.Parameter(type, "a")
		' Single throws when the sequence is empty or holds more than one pair.
		Dim p As KeyValuePair(Of String, String) = keyValuePairs.Single()
		Dim r As Expression = LambdaOperator(p.Value, p.Key, parameter)

		Return Convert(Expression.Lambda(r, parameter), expression, True)
	End Function

End Class
