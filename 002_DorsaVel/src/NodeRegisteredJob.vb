' Tree node for one registered job, with execute, edit and delete commands; a double-click
' executes. Its children come from deserializing the job file: a JobAction root yields its nested
' actions, each shown as a NodeEngineAction tied to the job file's directory. A confirmed edit
' refreshes this node and notifies the parent NodeRegisteredJobs node.
Imports ValmeZo
Imports Crono.Sql

Public Class NodeRegisteredJob : Inherits Nodo
    Implements INodeReorganizable(Of IRegisteredJob)

    Private _RegisteredJob As IRegisteredJob
    Private ReadOnly ParentRegisteredJobsNode As NodeRegisteredJobs

    Public ReadOnly Property Item As IRegisteredJob Implements INodeReorganizable(Of IRegisteredJob).Item
        Get
            Return _RegisteredJob
        End Get
    End Property

    Public Sub New(rJob As IRegisteredJob, parent As NodeRegisteredJobs)

        ParentRegisteredJobsNode = parent
        _RegisteredJob = rJob
        RefreshName()

        Icono = Recursos.BitmapImage("/Resources/img/16x16/flash.png")
        Comandos = {ExecuteJobCommand, EditJobCommand, DeleteJobCommand}
        ComandoDobleClick = ExecuteJobCommand
        AutoLeerHijos = True

        ObtenedorHijos = Function() GetChildren()
        ConstructorNodos = Function(j) New NodeEngineAction(j, rJob.File.Directory)

    End Sub

    Private Sub RefreshName()
        Texto = Item.Name
    End Sub

    ''' <summary>
    ''' Any root that is not a JobAction, including Nothing, gives an empty array. A JobAction whose
    ''' Actions is Nothing gives an empty sequence through EmptyIfNull.
    ''' </summary>
    Private Function GetChildren() As IEnumerable(Of EngineAction)
        Dim action = Item.File.TryCronoDeserialize(Of EngineAction)
        If TypeOf action Is JobAction Then
            Return action.Cast(Of JobAction).Actions.EmptyIfNull
        Else
            Return New EngineAction() {}
        End If
    End Function

    Public ReadOnly Property ExecuteJobCommand As New Comando(Common.Language.Literals.Execute, Sub() ExecuteJob(), Nothing)
    Public ReadOnly Property EditJobCommand As New Comando(Common.Language.Literals.Modify, Sub() EditJob(), Nothing)
    Public ReadOnly Property DeleteJobCommand As New Comando(Common.Language.Literals.Delete, Sub() DeleteJob(), Nothing) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")}

    Private Sub ExecuteJob()
        Paneles.PanelEjecucion.Show(Item.File)
    End Sub

    Private Sub EditJob()
        ' Only an edit the panel confirms renames the node, reloads its children and tells the
        ' parent, so the parent can react to the change.
        If Paneles.PanelRegisteredJob.Show(Item) Then
            RefreshName()
            Actualizar()
            ParentRegisteredJobsNode.OnItemOperationCompleted()
        End If
    End Sub

    Private Sub DeleteJob()
        ' The node is removed only after the user confirms the question that names the job.
        If UserInteraction.Question(String.Format(Common.Language.Literals.AskDeleteTheJobParameterBetweenQuotes, Item.Name)) Then
            Me.RemoveFromParent()
        End If
    End Sub

End Class
