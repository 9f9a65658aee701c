' Turns SQL predicates and expressions into short display texts. NormalizarPorElPrimerFiltro picks
' a label for a predicate from its first usable filter and relies on ValorToString to render
' operand values. Anything it cannot name falls back to a generic "filtered" literal.
Imports System.Runtime.CompilerServices
Imports ValmeZo.Language
Imports Crono.Sql

Public Module ExtensionesDeMultiPredicate

	<Extension>
	Public Function NormalizarPorElPrimerFiltro(predicado As MultiPredicateBase) As String
		Dim result As String
		If Not predicado.IsMultiPredicate Then
			' Only a single, non-multi predicate is labelled. A lone business item gives its name,
			' an equality gives its right operand, and an IN with exactly one item gives that
			' item.
			If predicado.Predicados.Count = 1 AndAlso predicado.Predicados.Single.IsBusinessItem Then
				result = predicado.Predicados.Single.BusinessItem.Name
			ElseIf predicado.PredicateOperator = OperatorType.Equals AndAlso predicado.RightOperand IsNot Nothing Then
				result = predicado.RightOperand.ValorToString
			ElseIf predicado.PredicateOperator = OperatorType.In AndAlso predicado.ExpressionListItems.Count = 1 Then
				result = predicado.ExpressionListItems.Single.ValorToString
			End If
		End If
		' Reached with Nothing both for multi-predicates and when no case above matched, since
		' result starts as Nothing.
		If result Is Nothing Then
			result = Literals.FilteredBetweenParentheses
		End If
		Return result
	End Function

	<Extension>
	Public Function ValorToString(exp As IExpression) As String
		Return exp.ValorToString("{0}")
	End Function

	<Extension>
	Public Function ValorToString(exp As IExpression, format As String) As String
		Dim result As String
		If exp.IsNull Then
			result = "NULL"
		ElseIf exp.IsSelectAll Then
			result = Literals.AllBetweenParentheses
		ElseIf exp.IsConstant Then
			Dim val = exp.GetExpressionValue
			If TypeOf val Is Boolean Then
				val = If(CBool(val), Literals.Yes, "No")
			End If
			result = String.Format(format, val)
		ElseIf exp.IsUsingSqlVariables Then
			result = exp.CronoSql
		ElseIf exp.IsBusinessItem Then
			result = exp.CronoSqlWithoutGuids
		Else
			result = String.Empty
		End If
		Return result
	End Function

End Module
