' Runs, in order, the calls a parent procedure makes, beginning with the first call whose name is
' equivalent to the given procedure's name. Each call is looked up in the project and run as its
' own procedure action.
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Public Class ExecuteChildrenProceduresAction
    Inherits EtlAction
    Public Sub New(procedure As ProcedureStatementInfo, procedurefrom As ProcedureStatementInfo)
        MyBase.New(procedure.Project.EntornoActivo)
        Me.Procedure = procedure
        Me.ProcedureFrom = procedurefrom
        If procedure Is Nothing Then Throw New CronoException(Literals.TheParentProcedureCannotBeNull)
    End Sub
    Public Property Procedure As ProcedureStatementInfo
    Public Property ProcedureFrom As ProcedureStatementInfo


    Public Overrides Sub Invoke(engine As EngineContext)
        Me.SubActions.Execute(engine)
    End Sub

    Public Overrides Function ToString() As String
        Return Procedure.Name
    End Function

    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        ' The matching call itself is included, along with every call after it. If no call
        ' matches, no actions are produced.
        For Each llamada In Procedure.Llamadas.SkipWhile(Function(p) Not p.EsEquivalente(ProcedureFrom.Name))
            Dim llamado = Procedure.Project.BuscarProcedimiento(llamada)
            ' A call with no matching procedure in the project stops the run here with an error
            ' naming that call.
            If llamado Is Nothing Then Throw New CronoException(String.Format(Literals.TheProcedureParameterBetweenQuotesHasNotBeenFoundCheckNoErrorInFileWhereIsDefined, llamada))
            Yield New ExecuteProcedureAction(llamado)
        Next
    End Function
End Class
