' Builds a tree node whose children are the query's columns, leaving out the column being edited.
' Each child is a NodoICrono that shows the column's internal alias and expression icon and sends
' its text to the formula panel.
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Schema

Namespace Reports
	Public Class NodoCronoColumnasEditor
		Inherits Nodo

		Public Sub New(ByVal con As Query, ByVal p As IPanelFormula)
			Me.New(con, Nothing, p)
		End Sub

		Public Sub New(ByVal con As Query, ByVal currentColumn As Common.QueryColumn, ByVal p As IPanelFormula)
			ConstructorNodos = Function(ob) New NodoICrono(DirectCast(ob, Common.QueryColumn).AliasInterno, DirectCast(ob, Common.QueryColumn).CronoExpression.Icon, p)
			' The match is by reference. When the shorter overload passes Nothing, no column
			' matches, so every column in con.Columns is listed.
			ObtenedorHijos = Function(tab) From c In con.Columns Where c IsNot currentColumn
		End Sub
	End Class

End Namespace
