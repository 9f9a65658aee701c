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

    Public Sub New(proc As Procedimiento)
        Me.New(proc.AllProcedureInstruction)
    End Sub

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
