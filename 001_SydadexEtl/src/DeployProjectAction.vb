' Reads the SQL instructions of every deploy file in a project once, at construction, and runs
' them as deploy steps. The constructor parses each file through InstructionsOf and keeps the
' result in the shared Instructions list, which each step filters by instruction type.
' CreateActions fixes the step order and drops steps that end up with no sub-actions.
Imports ValmeZo
Imports Sydadex.Sql

Public Class DeployProjectAction
    Inherits Common.EngineAction

    Private ReadOnly Project As Proyecto
    Friend ReadOnly Instructions As List(Of Sql.IInstruccion)

    Public Sub New(pyto As Proyecto)
        Me.Project = pyto
        Me.Instructions = Me.Project.DeployFiles.SelectMany(Function(f) InstructionsOf(f)).ToList
    End Sub

    ''' <summary>
    ''' The instructions of one deploy file; a syntax error names the file it is in and the line from the file's top.
    ''' </summary>
    Private Function InstructionsOf(f As IO.FileInfo) As List(Of Sql.IInstruccion)
        Dim t = f.ReadAllText, h = t.Substring(0, t.Length - t.RemoveYamlHeader.Length).Count(Function(c) c = vbLf)
        Try
            Return Project.GetInstructions(t.RemoveYamlHeader, True).ToList
        Catch ex As Sql.SyntaxErrorException
            If ex.Location IsNot Nothing Then ex.Location.LineNumber += h : ex.Location.EndLine += h
            Throw New Sql.SyntaxErrorException($"{Project.Carpeta.RutaRelativa(f)}: {ex.Message}")
        End Try
    End Function

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        MyBase.SubActions.Execute(engine)
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
        ' Steps run in this order, so types, schemas and tables are created before foreign keys,
        ' indexes, functions, procedures and triggers.
        Dim queries = New List(Of Common.EngineAction)({New DeployStepAction(Me, InstructionType.Types),
                       New DeployStepAction(Me, InstructionType.Schemas),
                       New DeployStepAction(Me, InstructionType.Sequences),
                       New DeployStepAction(Me, InstructionType.Types_ColumnsTypes),
                       New DeployStepAction(Me, InstructionType.Types_TableTypes),
                       New DeployStepAction(Me, InstructionType.CreateTable),
                       New DeployStepAction(Me, InstructionType.CreateView),
                       New DeployStepAction(Me, InstructionType.Tables_Fks),
                       New DeployStepAction(Me, InstructionType.CreateIndex),
                       New DeployStepAction(Me, InstructionType.CreateFunction),
                       New DeployProceduresAction(Me),
                       New DeployStepAction(Me, InstructionType.Triggers)})

        Return queries.Where(Function(i) Not i.SubActions.IsEmpty)
    End Function

    Public Overrides Function ToString() As String
        Return Common.Language.Literals.DeployProject
    End Function

End Class
