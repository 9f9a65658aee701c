' Runs the nested Actions only when Condition evaluates to True, and logs which branch was taken.
' Both Condition and Actions must be set: either being Nothing throws a SydadexException before
' anything is evaluated, even if the condition would have been false.
Imports Sydadex.Sql

<SDL("IF")>
<Category("Programación")>
Public Class IfAction
   Inherits EngineAction

   <Content>
   Public Property Actions As IEnumerable(Of EngineAction)
   Public Property Condition As IExpression(Of Boolean)

   Public Sub New()
      MyBase.New()
   End Sub

   Public Overrides Sub Invoke(engine As EngineContext)
      If Condition Is Nothing Then Throw New SydadexException(Language.Literals.NullConditionExceptionMessage)
      If Actions Is Nothing Then Throw New SydadexException(Language.Literals.NullActionsToExecuteExceptionMessage)
      If Condition.Evaluate(engine) Then
         Logger.WriteLine(Language.Literals.ConditionIsMetActionsWillBeExecuted)
         Actions.Execute(engine)
      Else
         Logger.WriteLine(Language.Literals.ConditionNotMet)
      End If
   End Sub
End Class
