Imports System.Collections.ObjectModel
Imports ValmeZo.Model

Partial Public Class LinkedModelToViewModelObservableCollection(Of TModel, TViewModel As ViewModelBase(Of TModel))

    ''' <summary>
    ''' Sets the view model constructor first, then gives each model already in the collection its
    ''' view model, in the models' order.
    ''' </summary>
    Protected Sub New(models As ObservableCollection(Of TModel), viewModelConstructor As Func(Of TModel, TViewModel))
        Me.New(models)
        Me.ViewModelConstructor = viewModelConstructor
        For Each item As TModel In models
            MyBase.Add(viewModelConstructor(item))
        Next
    End Sub

End Class
