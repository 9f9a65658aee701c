' Turns lists of SQL variables into a URL query string, a name-to-value dictionary, or new
' variables that hold values already evaluated. The query-string form rebuilds each value from the
' expression's Crono text, without an engine. The dictionary and Simplify forms evaluate each
' expression against the EngineContext they are given.
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Public Module ExtensionesDeVariableAssigment
   <Extension>
   Public Function UrlEncoded(v As ISqlVariable) As String
      Dim valorCronoEvaluado As String = v.Expression.CronoSql.CronoDeserialize(Of Object).ToString
      Return $"{ExtensionesDeString.UrlEncode(v.Name.Desencorcheta)}={ExtensionesDeString.UrlEncode(valorCronoEvaluado)}"
   End Function

   <Extension>
   Public Function UrlEncoded(lista As IEnumerable(Of ISqlVariable)) As String
      Return String.Join("&", lista.Select(Function(v) UrlEncoded(v)))
   End Function

   <Extension>
   Public Function ToDictionary(params As IEnumerable(Of ISqlVariable), engine As EngineContext) As Dictionary(Of String, Object)
      Dim dic As New Dictionary(Of String, Object)
      If params IsNot Nothing Then
         For Each param In params
            ' Dictionary.Add throws on a repeated name, so one duplicate variable stops the whole
            ' conversion; a Nothing list gives an empty dictionary.
            dic.Add(param.Name, param.Expression.Evaluate(engine))
         Next
      End If
      Return dic
   End Function

   <Extension>
   Public Iterator Function Simplify(params As IEnumerable(Of ISqlVariable), engine As EngineContext) As IEnumerable(Of SqlVariable)
      ' This is an iterator, so each expression is evaluated only when the result is enumerated,
      ' against the engine state at that moment.
      For Each param In params.EmptyIfNull
         Yield New SqlVariable With {
            .Name = param.Name,
         .Expression = CronoConvert.CronoSerialize(param.Expression.Evaluate(engine)).ToExpression
         }
      Next
   End Function
End Module
