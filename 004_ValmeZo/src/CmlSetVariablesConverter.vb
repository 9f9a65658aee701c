' Evaluates the child items with one variable pushed per attribute of the source element. Each
' attribute's key is the variable name, and its evaluated value is wrapped back into an
' expression.
Imports System.Xml.Linq
Imports Sydadex.Sql

<NonTranslatableDescription("SET")>
Public Class CmlSetVariablesConverter
    Inherits CmlConverter


    Private ReadOnly Dic As ExpressionDictionary


    Public Sub New(element As ICmlElement)
        MyBase.New(element)

    End Sub

     

    Public Overrides Function Evaluate(engine As EngineContext) As IEnumerable(Of XNode)
        Dim res As IEnumerable(Of XNode) = Nothing
        ' ToList forces the children to be evaluated inside the callback, while the variables are
        ' in effect. A lazy sequence would only be enumerated after StackAndExecute returns.
        engine.StackAndExecute(Variables(engine), Sub()
                                                      res = Evaluate(Element.Items, engine).ToList
                                                  End Sub)
        Return res


    End Function


    Friend Iterator Function Variables(engine As EngineContext) As IEnumerable(Of ISqlVariable)
        ' Each attribute is evaluated only when this iterator is enumerated, using the engine as
        ' it is at that moment.
        For Each kvp As KeyValuePair(Of String, Sydadex.Sql.IExpression) In Element.Attributes
            Dim n = kvp.Key
            Dim v = SydadexConvert.ToExpression(kvp.Value.Evaluate(engine))
            Yield New Sydadex.Sql.SqlVariable(n, v)
        Next
    End Function


End Class
