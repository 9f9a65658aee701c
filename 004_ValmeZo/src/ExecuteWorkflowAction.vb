' Turns a Workflow tree into runnable engine actions and runs one node of it. Invoke either calls
' a stored procedure, runs the child actions in parallel, or runs them in series. CreateActions
' supplies those children by wrapping each workflow item in a new ExecuteWorkflowAction, so the
' tree is walked recursively. A run of parallel-branch items is first regrouped into a synthetic
' parallel workflow. Workflow must be set, through a constructor, the property or File, before any
' member that reads it is used.
Imports Crono.Sql

<SDL("EXECUTE WORKFLOW"), Category("Ejecución")>
Public Class ExecuteWorkflowAction
    Inherits EngineAction
#Region "Propiedades"
#Region "Workflow"
    Public Property Workflow As Workflow

    Private _File As IO.FileInfo
    ''' <summary>
    ''' Assigning a file deserializes its content straight into Workflow, replacing any workflow set
    ''' before.
    ''' </summary>
    Public Property File As IO.FileInfo
        Get
            Return _File
        End Get
        Set(value As IO.FileInfo)
            _File = value
            Workflow = _File.CronoDeserialize(Of Workflow)()
        End Set
    End Property
#End Region
#End Region

    Public Sub New()
    End Sub
    Public Sub New(wf As Workflow)
        Workflow = wf
    End Sub
    Public Overrides Sub Invoke(engine As EngineContext)
        If ProcedureName IsNot Nothing Then
            Dim action As New ExecuteProcedureAction With {.Name = ProcedureName}
            ' When the parent action has a log id, it becomes the procedure's first parameter;
            ' without a parent or an id, the procedure runs with no parameter.
            Dim id = Parent?.DbLogId
            If id IsNot Nothing Then
                action.Parameter1 = id.Value.ToExpression
            End If
            action.Execute(engine)
        ElseIf WorkflowType = WorkflowType.Paralell Then
            SubActions.ExecuteParallel(engine)
        Else
            SubActions.Execute(engine)
        End If
    End Sub
    ''' <summary>
    ''' A single item is returned as is, not wrapped, so a branch with one step adds no extra series
    ''' level.
    ''' </summary>
    Private Function CreateSubWorkflow(name As String, items As List(Of Workflow)) As Workflow
        If items.Count = 1 Then
            Return items.Single
        Else
            Return New Workflow(WorkflowType.Serie) With {
                .WorkflowItems = items,
                .Name = name
            }
        End If
    End Function
    Private ReadOnly Property WorkflowType As WorkflowType
        Get
            Return Workflow.WorkflowType
        End Get
    End Property

    Private ReadOnly Property ProcedureName As String
        Get
            ' A table node runs the table's load procedure, as the table's own EXECUTE does.
            If WorkflowType = WorkflowType.ExecuteTable AndAlso Workflow.ProcedureName Is Nothing Then Return Workflow.Table?.DefaultLoadProcedureName
            Return Workflow.ProcedureName
        End Get
    End Property
    Public Overrides Function ToString() As String
        With Workflow
            If .WorkflowType = WorkflowType.ExecuteTable Then
                Return .Table.FullName
            ElseIf ProcedureName IsNot Nothing Then
                Return ProcedureName
            Else
                Return {.WorkflowType.ToString.ToUpper, .Name}.JoinSpace()
            End If
        End With
    End Function
    ''' <summary>
    ''' Only nodes without a procedure name save a log here, so procedure nodes and table-load nodes
    ''' don't.
    ''' </summary>
    Public Overrides ReadOnly Property ShouldSaveLog As Boolean
        Get
            Return ProcedureName Is Nothing
        End Get
    End Property

    ''' <summary>
    ''' A file node yields only the action deserialized from its file. Other nodes yield one wrapped
    ''' action per item, in order, for Invoke to run.
    ''' </summary>
    Protected Overrides Iterator Function CreateActions() As IEnumerable(Of EngineAction)
        If WorkflowType = WorkflowType.ExecuteFile Then
            Yield Workflow.File.CronoDeserialize(Of EngineAction)()
        Else
            For Each wf In Workflow.WorkflowItems.EmptyIfNull
                If wf.WorkflowType = WorkflowType.ParalellBranch Then
                    Dim sub_wf = New Workflow(WorkflowType.Paralell)
                    ' From the first branch item on, consecutive branch items become branches of
                    ' one parallel workflow, and all items after them form one more branch, a
                    ' series with an empty name. For items A, B, C, D, E where B and C are
                    ' branches, this yields A, then Parallel{B, C, Serie{D, E}}. If only D
                    ' followed, D itself would be added.
                    Dim remaining = Workflow.WorkflowItems.Skip(Workflow.WorkflowItems.IndexOf(wf)).ToList
                    Dim parallels = remaining.TakeWhile(Function(wf1) wf1.WorkflowType = WorkflowType.ParalellBranch).ToList
                    remaining = remaining.Skip(parallels.Count).ToList
                    For Each parallel In parallels
                        sub_wf.WorkflowItems.Add(CreateSubWorkflow(parallel.Name, CType(parallel.Items, List(Of Workflow))))
                    Next
                    If Not remaining.IsEmpty Then
                        sub_wf.WorkflowItems.Add(CreateSubWorkflow(String.Empty, remaining))
                    End If
                    Yield New ExecuteWorkflowAction(sub_wf)
                    ' The items after the branches were already taken into the parallel workflow,
                    ' so the loop stops here.
                    Exit For
                Else
                    Yield New ExecuteWorkflowAction(wf)
                End If
            Next
        End If
    End Function
End Class
