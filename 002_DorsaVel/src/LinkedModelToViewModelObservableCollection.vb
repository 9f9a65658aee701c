' Keeps an observable collection of view models in step with an observable collection of models.
' Each model change event is mirrored by creating, disposing, removing or moving the matching view
' model, and moving a view model moves the model at the same indices. Derived classes must set
' ViewModelConstructor before the models change. View models are matched to models through their
' Model property with Equals.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports ValmeZo.Model

''' <summary>
''' En esta Colección ViewModels, los ViewModels tienen que heredar de la clase 'ViewModelBase(of TModel)'
'''  , son normales los hijos de esta clase.
''' </summary>
Public Class LinkedModelToViewModelObservableCollection(Of TModel, TViewModel As ViewModelBase(Of TModel))
    Inherits ObservableCollection(Of TViewModel)

    Protected ViewModelConstructor As Func(Of TModel, TViewModel)
    Protected Friend ReadOnly Models As ObservableCollection(Of TModel)
    ''' <summary>
    ''' Set while this collection moves the models, so the Move event that echoes back is ignored.
    ''' </summary>
    Private IsMovingModels As Boolean

    Protected Sub New(models As ObservableCollection(Of TModel))
        MyBase.New()
        Me.Models = models

        AddHandler models.CollectionChanged, AddressOf ActualizarViewModelsColumnas
    End Sub

    Protected Overridable Sub ActualizarViewModelsColumnas(sender As Object, e As NotifyCollectionChangedEventArgs)
        Select Case e.Action
            Case NotifyCollectionChangedAction.Add
                InsertarViewModels(e.NewItems)

            Case NotifyCollectionChangedAction.Remove
                EliminarViewModels(e.OldItems)

            Case NotifyCollectionChangedAction.Replace
                EliminarViewModels(e.OldItems)
                InsertarViewModels(e.NewItems)

            Case NotifyCollectionChangedAction.Move
                If IsMovingModels Then Exit Sub
                For Each model As TModel In e.NewItems
                    Dim ViewModel as TViewModel = GetViewModel(model)

                    ' MyBase.MoveItem bypasses the override below, so the models are not moved a
                    ' second time; the view model goes to its model's new index.
                    MyBase.MoveItem(MyBase.IndexOf(ViewModel), Me.Models.IndexOf(ViewModel.Model))
                Next

            Case NotifyCollectionChangedAction.Reset
                ' Clear does not call RemoveItem, so the view models are disposed here before the
                ' rebuild.
                For Each vm In Me
                    vm.Dispose()
                Next
                MyBase.Clear()

                For Each model As TModel In Me.Models
                    MyBase.Add(Me.ViewModelConstructor(model))
                Next
        End Select
    End Sub

    Public Function GetViewModel(model As TModel) As TViewModel
        ' Single throws when no view model, or more than one, matches the model.
        Return Me.Single(Function(vm) vm.Model.Equals(model))
    End Function

    Private Sub InsertarViewModels(newCols As IList)
        For Each model As TModel In newCols
            ' Inserts at the model's own index, e.g. a model added at position 2 gets its view
            ' model at position 2, which keeps both lists aligned.
            MyBase.Insert(Me.Models.IndexOf(model), Me.ViewModelConstructor(model))
        Next
    End Sub

    Private Sub EliminarViewModels(list As IList)
        For Each model As Object In list
            ' With no match, SingleOrDefault gives Nothing and Remove does nothing; a match goes
            ' through RemoveItem, which disposes it.
            MyBase.Remove(Me.SingleOrDefault(Function(vm) vm.Model.Equals(model)))
        Next
    End Sub

    Protected Overrides Sub RemoveItem(index As Integer)
        Me(index).Dispose()
        MyBase.RemoveItem(index)
    End Sub

    Protected Overrides Sub MoveItem(oldIndex As Integer, newIndex As Integer)
        MyBase.MoveItem(oldIndex, newIndex)

        Me.IsMovingModels = True
        Me.Models.Move(oldIndex, newIndex)
        Me.IsMovingModels = False
    End Sub

    Private Sub UnLink()
        RemoveHandler Models.CollectionChanged, AddressOf ActualizarViewModelsColumnas

        ' Detaches from the models and disposes the view models, but leaves them in the
        ' collection.
        For Each vm In Me
            vm.Dispose()
        Next
    End Sub

End Class
