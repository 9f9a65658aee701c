Imports System.ComponentModel

Namespace Model
    ''' <summary>
    ''' A view model over one model: a change the model notifies is passed on under the same name,
    ''' so views bound to the view model follow the model. Dispose stops following it.
    ''' </summary>
    Public MustInherit Class ViewModelBase(Of TModel)
        Inherits NotifyPropertyChanged
        Implements IDisposable

        Public Sub New(model As TModel)
            Me.Model = model
            Dim notifier = TryCast(model, INotifyPropertyChanged)
            If notifier IsNot Nothing Then AddHandler notifier.PropertyChanged, AddressOf OnModelPropertyChanged
        End Sub

        Public ReadOnly Property Model As TModel

        Protected Overridable Sub OnModelPropertyChanged(sender As Object, e As PropertyChangedEventArgs)
            RaisePropertyChanged(e.PropertyName)
        End Sub

        Public Overridable Sub Dispose() Implements IDisposable.Dispose
            Dim notifier = TryCast(Model, INotifyPropertyChanged)
            If notifier IsNot Nothing Then RemoveHandler notifier.PropertyChanged, AddressOf OnModelPropertyChanged
        End Sub
    End Class
End Namespace
