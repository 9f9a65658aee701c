' Keeps one QueryColumnViewModel per column of a query's column collection, with the base linked
' collection mirroring model changes. After each such change, every view model is told its
' internal alias may have changed. The owning query's catalog-change event clears the popup items
' of every view model until Dispose removes that handler.
Imports ValmeZo
Imports System.ComponentModel

Namespace Reports

    ''' <summary>
    ''' Internally maps the columns of the model to the view models.
    ''' </summary>
    Public Class QueryColumnViewModelCollection
        Inherits LinkedModelToViewModelObservableCollection(Of ValmeZo.QueryColumn, QueryColumnViewModel)

        ''' <summary>
        ''' Set while alias notifications are in progress so that nested calls return at once
        ''' instead of looping.
        ''' </summary>
        Private _IsNotifyingInternalAlias As Boolean

        Public ReadOnly Property Query As Query
            Get
                ' Reaches the owning query through the column collection held by the base class.
                Return DirectCast(Models, QueryColumnCollection).Query
            End Get
        End Property

        ''' <summary>
        ''' Each column gets a QueryColumnViewModel.
        ''' </summary>
        Public Sub New(ByVal columnas As QueryColumnCollection)
            Me.New(columnas, Function(col) New QueryColumnViewModel(col))
        End Sub

        Protected Sub New(ByVal columnas As QueryColumnCollection, ByVal viewModelConstructor As Func(Of QueryColumn, QueryColumnViewModel))
            MyBase.New(columnas, viewModelConstructor)
            ' Must follow MyBase.New, because Query reads Models from the base class.
            AddHandler Query.CatalogoCambiado, AddressOf OnCatalogChanged

        End Sub

        Friend Sub NotifyColumnViewModelsAliasInternoMightHaveChanged()

            ' If a view model's notification leads back here, the flag makes the nested call do
            ' nothing.
            If Not _IsNotifyingInternalAlias Then
                _IsNotifyingInternalAlias = True
                For Each viewModel In Me
                    viewModel.NotifyAliasInternoMightHaveChanged()
                Next
                _IsNotifyingInternalAlias = False
            End If
        End Sub

        Protected Overrides Sub ActualizarViewModelsColumnas(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs)
            MyBase.ActualizarViewModelsColumnas(sender, e)
            ' Runs after the base has synchronised the view models, so view models added by this
            ' change are notified too.
            NotifyColumnViewModelsAliasInternoMightHaveChanged()
        End Sub

        Private Sub OnColumnTypeChanged(col As Common.QueryColumn, e As EventArgs)
            Dim viewModel = Me.GetViewModel(col)
            ' Ignores columns without a view model and any column whose view model is in the
            ' middle of an update.
            If (viewModel IsNot Nothing AndAlso Not viewModel.IsBeingUpdated) Then
                RaiseColumnTypeChanged(col)
            End If
        End Sub

        Public Event ColumnTypeChanged(col As Common.QueryColumn, e As EventArgs)

        Friend Sub RaiseColumnTypeChanged(col As ValmeZo.QueryColumn)
            RaiseEvent ColumnTypeChanged(col, EventArgs.Empty)
        End Sub

        Private Sub OnCatalogChanged(sender As Object, e As System.EventArgs)
            ' A catalog change clears the cached popup items of each column view model.
            Me.ForEach(Sub(col) col.ClearPopupItemsForViews())
        End Sub

        Public Sub Dispose()
            RemoveHandler Query.CatalogoCambiado, AddressOf OnCatalogChanged
        End Sub

    End Class
End Namespace
