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
        ' Takes only instructions of this step's type, in file order. ToList fixes the set
        ' when the actions are created.
        Return Me.DeployProject.Instructions.Where(Function(i) i.Type = Me.InstructionType).Select(Function(i) New ExecuteInstructionAction(i)).ToList
    End Function

    Public Overrides Function ToString() As String
        ' Keeps only the text after the last dot.
        Return Me.InstructionType.ToString.Split(".").Last
    End Function

End Class
