Imports ValmeZo

Public Class DeployStepAction
    Inherits Common.EngineAction

    Private ReadOnly InstructionType As Sql.InstructionType

    Private ReadOnly DeployProject As DeployProjectAction

    Public Overrides Sub Invoke(engine As Common.EngineContext)
        MyBase.SubActions.Execute(engine)
    End Sub

    Public Sub New(deploy As DeployProjectAction, insType As Sql.InstructionType)
        Me.InstructionType = insType
        Me.DeployProject = deploy
    End Sub

    Protected Overrides Function CreateActions() As IEnumerable(Of Common.EngineAction)
        ' Takes only instructions of this step's type, in file order, but tables and views each after
        ' those they reference. ToList fixes the set when the actions are created.
        Dim instructions = Me.DeployProject.Instructions.Where(Function(i) i.Type = Me.InstructionType).ToList
        If Me.InstructionType = Global.Sydadex.Sql.InstructionType.CreateTable OrElse
           Me.InstructionType = Global.Sydadex.Sql.InstructionType.CreateView Then instructions = ReferencedTablesFirst(instructions)
        Return instructions.Select(Function(i) New ExecuteInstructionAction(i)).ToList
    End Function

    ''' <summary>
    ''' The tables in file order, but each after the tables of the deploy its foreign keys reference
    ''' (a CREATE TABLE fails when a table it references does not exist yet); views likewise, each
    ''' after the views of the deploy its query reads.
    ''' </summary>
    Private Shared Function ReferencedTablesFirst(tables As List(Of Sql.IInstruccion)) As List(Of Sql.IInstruccion)
        Return tables.ReferencedFirst(Function(t) If(TryCast(t, Sql.ICreateTable)?.ForeignTables, t.Identifiers.Select(Function(i) i.FullName)).
                                          SelectMany(Function(referenced) tables.Where(Function(r) r.MainIdentifier.EsIgualA(referenced))))
    End Function

    Public Overrides Function ToString() As String
        ' Keeps only the text after the last dot.
        Return Me.InstructionType.ToString.Split(".").Last
    End Function

End Class
