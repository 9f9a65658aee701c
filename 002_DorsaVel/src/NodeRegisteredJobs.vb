' Shows the registered job list as a tree node whose children are NodeRegisteredJob nodes over the
' same List instance passed in. The container methods edit that list directly. When an item
' operation completes, the whole list is written back to JobsConfiguration.RegisteredJobs.
Imports System.IO
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Public Class NodeRegisteredJobs
  Inherits Nodo
  Implements INodeContainer(Of IRegisteredJob), INodeContainerOnItemOperations(Of IRegisteredJob)

  Private ReadOnly Jobs As List(Of IRegisteredJob)

  Sub New(jobs As List(Of IRegisteredJob))

    Me.Jobs = jobs
    MostrarComoPadre = False
    ObtenedorHijos = Function() Me.Jobs
    ConstructorNodos = Function(j) New NodeRegisteredJob(j, Me)

  End Sub

  Private _NewJobCommand As New Comando(Literals.NewJob,
                                        Sub() NewJob(), Nothing)

  Public ReadOnly Property NewJobCommand As Comando
    Get
      Return _NewJobCommand
    End Get
  End Property

  Private Sub NewJob()

    Dim options = New OpenFileDialogOptions
    options.Title = Literals.SelectTheJob
    options.Extensions = {FileExtensions.job}

    ' A cancelled dialog returns Nothing, and then no job is added.
    Dim fileInfo As FileInfo = OpenFileDialog.SelectFile(options)
    If fileInfo IsNot Nothing Then
      Me.AddNewChild(New RegisteredJob With {.Name = fileInfo.NameWithoutExtension,
                                             .File = fileInfo})
    End If

  End Sub

  Public Sub AddItemInModel(item As IRegisteredJob) Implements INodeContainer(Of IRegisteredJob).AddItemInModel

    Me.Jobs.Add(item)

  End Sub

  Public Sub InsertItemInModel(item As IRegisteredJob, indexItem As IRegisteredJob) Implements INodeContainer(Of IRegisteredJob).InsertItemInModel

    ' The job is inserted after indexItem: if indexItem is at position 2, the new job goes to 3.
    ' If indexItem is absent, IndexOf gives -1 and the job goes first.
    Dim index = Jobs.IndexOf(indexItem)
    Jobs.Insert(index + 1, item)

  End Sub

  Public Sub RemoveItemFromModel(item As IRegisteredJob) Implements INodeContainer(Of IRegisteredJob).RemoveItemFromModel

    Jobs.Remove(item)

  End Sub

  Public Sub OnItemOperationStarted() Implements INodeContainerOnItemOperations(Of IRegisteredJob).OnItemOperationStarted

  End Sub

  Public Sub OnItemOperationCompleted() Implements INodeContainerOnItemOperations(Of IRegisteredJob).OnItemOperationCompleted

    ' Stores the shared list reference, including every add, insert or removal made since.
    JobsConfiguration.RegisteredJobs = Jobs

  End Sub

End Class
