' Mirrors a source group into a PaginaView. A copy built with the two-argument constructor takes
' DataContext, ItemsSource and ItemTemplate one way from the source group. It waits until its item
' containers are generated and it is loaded, then asks PaginaView to insert its pages. The pages
' themselves are listed through Paginas.
Imports ValmeZo
Imports System.Collections.Specialized
Imports System.Windows.Data
Imports System.Windows.Threading
Imports System.Windows.Controls.Primitives
Imports System.Runtime.CompilerServices

Namespace Controls
    Public Class PaginaViewGroupItem
        Inherits ItemsControl
        Implements IPaginaViewItem

        Friend PaginaView As PaginaView

        Friend SourceGroup As PaginaViewGroupItem

        Private ItemsHaveChanges As Boolean

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The one-way bindings make the copy follow the source group's data without ever pushing
        ''' changes back to it.
        ''' </summary>
        Public Sub New(source As PaginaViewGroupItem, pv As PaginaView)
            PaginaView = pv
            SourceGroup = source

            SetBinding(DataContextProperty, New Binding("DataContext") With {.Source = source, .Mode = BindingMode.OneWay})
            SetBinding(ItemsSourceProperty, New Binding("ItemsSource") With {.Source = source, .Mode = BindingMode.OneWay})
            SetBinding(ItemTemplateProperty, New Binding("ItemTemplate") With {.Source = source, .Mode = BindingMode.OneWay})
            AddHandler ItemContainerGenerator.StatusChanged, Sub() SendItemsToPaginaView()
        End Sub

        ''' <summary>
        ''' Runs on Loaded, DataContextChanged and generator status changes. A GeneratingContainers
        ''' pass sets the flag, and a later call that finds the containers generated and the control
        ''' loaded clears it. The insertion is therefore posted at Render priority once per
        ''' generation, after the containers exist.
        ''' </summary>
        Private Sub SendItemsToPaginaView() Handles Me.Loaded, Me.DataContextChanged
            If ItemsHaveChanges AndAlso ItemContainerGenerator.Status = GeneratorStatus.ContainersGenerated AndAlso IsLoaded Then
                Dispatcher.BeginInvoke(Sub() PaginaView.InsertPaginaViewGroupItems(Me), DispatcherPriority.Render)
                ItemsHaveChanges = False
            ElseIf ItemContainerGenerator.Status = GeneratorStatus.GeneratingContainers Then
                ItemsHaveChanges = True
            End If
        End Sub

        Protected Overrides Sub OnItemsChanged(ByVal e As NotifyCollectionChangedEventArgs)
            MyBase.OnItemsChanged(e)
            ' Removes and moves call PaginaView at once when containers already exist. Other
            ' changes reach it through the generator status path.
            If (e.Action = NotifyCollectionChangedAction.Remove Or e.Action = NotifyCollectionChangedAction.Move) AndAlso ItemContainerGenerator.Status = GeneratorStatus.ContainersGenerated Then
                PaginaView.InsertPaginaViewGroupItems(Me)
            End If
        End Sub

        Friend Iterator Function Paginas() As IEnumerable(Of PaginaViewItem)
            For Each item In Items
                ' Items whose container has not been generated yet are skipped.
                Dim obj = ItemContainerGenerator.ContainerFromItem(item)
                If obj IsNot Nothing Then
                    For Each pageView In obj.VisualTreeDescendants(Of PaginaViewItem)()
                        Yield pageView
                    Next
                End If
            Next
        End Function
    End Class

End Namespace
