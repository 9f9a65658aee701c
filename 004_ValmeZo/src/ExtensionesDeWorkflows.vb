Imports System.IO
Imports System.Runtime.CompilerServices

''' <summary>
''' The workflows a job file holds: the workflows its actions execute (at any depth of jobs and
''' action lists), or the workflow the file itself is.
''' </summary>
Public Module ExtensionesDeWorkflows

    ''' <summary>
    ''' The workflows the action executes, or Nothing when it executes none.
    ''' </summary>
    <Extension>
    Public Function TryGetWorkflows(action As EngineAction) As IEnumerable(Of Workflow)
        Dim l = WorkflowsOf(action).Where(Function(wf) wf IsNot Nothing).ToList
        If l.Count = 0 Then Return Nothing
        Return l
    End Function

    ''' <summary>
    ''' The workflows of a job file; empty when the file holds none or cannot be read.
    ''' </summary>
    <Extension>
    Public Function TryGetWorkflows(file As FileInfo) As IEnumerable(Of Workflow)
        If file Is Nothing OrElse Not file.Exists Then Return New List(Of Workflow)
        Dim action = file.TrySydadexDeserialize(Of EngineAction)
        If action IsNot Nothing Then Return If(action.TryGetWorkflows, New List(Of Workflow))
        Dim wf = file.TrySydadexDeserialize(Of Workflow)
        If wf IsNot Nothing Then Return {wf}.ToList
        Return New List(Of Workflow)
    End Function

    Private Iterator Function WorkflowsOf(action As EngineAction) As IEnumerable(Of Workflow)
        If TypeOf action Is ExecuteWorkflowAction Then
            Yield DirectCast(action, ExecuteWorkflowAction).Workflow
        ElseIf TypeOf action Is JobAction Then
            For Each a In DirectCast(action, JobAction).Actions.EmptyIfNull
                For Each wf In WorkflowsOf(a)
                    Yield wf
                Next
            Next
        ElseIf TypeOf action Is ExecuteActionsAction Then
            For Each a In DirectCast(action, ExecuteActionsAction).Actions.EmptyIfNull
                For Each wf In WorkflowsOf(a)
                    Yield wf
                Next
            Next
        End If
    End Function

End Module
