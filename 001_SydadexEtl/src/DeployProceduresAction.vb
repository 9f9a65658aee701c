Imports ValmeZo
Imports Sydadex.Sql

Public Class DeployProceduresAction
    Inherits Common.EngineAction

    'Instructores que crean Procedimientos que pueden o son a deployar.
    Private ReadOnly Procedures As List(Of Sql.ICreateProcedure)

    Private Sub New(procedures As IEnumerable(Of Sql.ICreateProcedure))
        Me.Procedures = procedures.ToList
    End Sub

    Public Sub New(deploy As DeployProjectAction)
        Me.New(deploy.Instructions.OfType(Of Sql.ICreateProcedure))
    End Sub

    Public Sub New(proc As ProcedureStatementInfo)
        Me.New(proc.AllProcedureInstruction)
    End Sub

    ''' <summary>
    ''' The procedures of one flow: those its nodes run, each with the procedures it calls.
    ''' </summary>
    Public Sub New(project As Proyecto, wf As Workflow)
        Me.New(ProceduresOf(project, wf).
               SelectMany(Function(p) p.AllProcedureInstruction).
               Distinct.
               ToList)
    End Sub

    ''' <summary>
    ''' The project procedures the node and its children run: a package or procedure node its
    ''' procedure, a table node the procedures that load the table, a file node the procedures of
    ''' the file. Names the project does not define are skipped.
    ''' </summary>
    Private Shared Iterator Function ProceduresOf(project As Proyecto, wf As Workflow) As IEnumerable(Of ProcedureStatementInfo)
        If wf Is Nothing Then Return
        Dim names As New List(Of String)
        If wf.Procedure IsNot Nothing Then names.Add(wf.Procedure.FullName)
        If wf.WorkflowType = WorkflowType.Paquete AndAlso wf.ProcedureName IsNot Nothing Then names.Add(wf.ProcedureName)
        For Each procedureName In names
            Dim p = project.BuscarProcedimiento(procedureName)
            If p IsNot Nothing Then Yield p
        Next
        If wf.WorkflowType = WorkflowType.ExecuteTable AndAlso wf.Table IsNot Nothing Then
            Dim loadProcedure = project.BuscarProcedimiento(wf.Table.DefaultLoadProcedureName)
            If loadProcedure IsNot Nothing Then Yield loadProcedure
            Dim table = project.BuscarTabla(wf.Table.FullName)
            If table IsNot Nothing Then
                For Each p In project.AllProcedures.Where(Function(x) x IsNot loadProcedure AndAlso CBool(x.UsaLaTabla(table)))
                    Yield p
                Next
            End If
        End If
        If wf.WorkflowType = WorkflowType.ExecuteFile AndAlso wf.File IsNot Nothing Then
            Dim file = project.BuscarFile(wf.File)
            If file IsNot Nothing Then
                For Each p In file.Procedures
                    Yield p
                Next
            End If
        End If
        For Each child In wf.WorkflowItems.EmptyIfNull
            For Each p In ProceduresOf(project, child)
                Yield p
            Next
        Next
    End Function

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        MyBase.SubActions.Execute(engine)
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
        Return Me.OrderedProcedures.Select(Function(proc) New ExecuteInstructionAction(proc))
    End Function

    ''' <summary>
    ''' Counts the items whose main tables share any table that p references. The caller passes
    ''' the list without p.
    ''' </summary>
    Public Function ReferencesCount(p As Sql.ICreateProcedure, items As IEnumerable(Of Sql.ICreateProcedure)) As Integer
        Dim tables = p.ReferencedTables.ToList
        Return items.Where(Function(item) item.MainTables.ContainsAny(tables)).Count
    End Function

    Public Overrides Function ToString() As String
        Return String.Format(Common.Language.Literals.DeployParameter, Common.Language.Literals.Procedures.ToLower)
    End Function

    Public Iterator Function OrderedProcedures() As IEnumerable(Of Sql.ICreateProcedure)
        'Solo Procedures - No funciones ( en teoria no necesitan nada ).
        'Idealmente los datos de los nombres se rearrian con las menores dependencias.
        'Quizas la cantidad de dependencas sea mejor priorizarls que el nombre.

        Dim ordered As List(Of Sql.ICreateProcedure) = Me.Procedures.OrderBy(Function(p) p.Name.FullName).ToList

        While ordered.IsNotEmpty
            ' Each round picks the remaining procedure whose referenced tables are main tables
            ' of the fewest other remaining procedures. OrderBy is stable, so ties keep the
            ' name order set above. Sorting again every round makes this quadratic or worse in
            ' the procedure count.
            Dim selected = ordered.OrderBy(Function(p) Me.ReferencesCount(p, ordered.ExceptOne(p))).First
            Yield selected
            ordered.Remove(selected)
        End While
    End Function

End Class
