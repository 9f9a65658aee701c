' Turns a mix of direct pages and page groups into one flat, ordered list of pages in ActualItems,
' and keeps the selected page and the selected item in step. Direct pages are added during a
' rebuild. Each group is placed as a new group element in the Customs panel of the template, and
' its pages arrive later through InsertPaginaViewGroupItems, at the position its group holds among
' the items. ItemsLoaded fires once the flat list holds as many pages as the items and groups
' contain.
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports DevExpress.Xpf.Grid
Imports Sydadex.Sql

Namespace Controls
	Partial Public Class PaginaView
		Inherits ItemsControl

		Public Shared ReadOnly SelectedPageProperty As DependencyProperty = DependencyProperty.Register("SelectedPage", GetType(PaginaViewItem), GetType(PaginaView), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnSelectedPagePropertyChanged)))
		Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(Object), GetType(PaginaView), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnSelectedItemPropertyChanged)))

		Public Event ItemsLoaded As EventHandler

		''' <summary>
		''' A page whose DataContext differs from the view's own and is not null is selected through
		''' that context; otherwise the page itself becomes the selected item.
		''' </summary>
		Private Shared Sub OnSelectedPagePropertyChanged(ByVal pv As PaginaView, ByVal e As DependencyPropertyChangedEventArgs)

			If Not pv.SelectedPage Is Nothing Then
				Dim defaultItem As Object = pv.SelectedPage
				If pv.SelectedPage.DataContext IsNot pv.DataContext AndAlso pv.SelectedPage.DataContext IsNot Nothing Then defaultItem = pv.SelectedPage.DataContext

				pv.SelectedItem = defaultItem

			End If

		End Sub

		''' <summary>
		''' The item is mapped back to a page by identity or by DataContext. An item that matches no
		''' page resets the selection to Nothing, which re-enters this handler and stops at the null
		''' check.
		''' </summary>
		Private Shared Sub OnSelectedItemPropertyChanged(pv As PaginaView, e As DependencyPropertyChangedEventArgs)

			If Not e.NewValue Is Nothing Then

				Dim selectedPage = pv.ActualItems.EmptyIfNull().FirstOrDefault(Function(item) item Is e.NewValue OrElse item.DataContext Is e.NewValue)

				If selectedPage Is Nothing Then

					pv.SelectedItem = Nothing

				ElseIf Not selectedPage Is pv.SelectedPage Then

					pv.SelectedPage = selectedPage

				End If

			End If

		End Sub

		Public Property SelectedPage As PaginaViewItem
			Get
				Return GetValue(SelectedPageProperty)
			End Get
			Set(value As PaginaViewItem)
				SetValue(SelectedPageProperty, value)
			End Set
		End Property

		Public Property SelectedItem As Object
			Get
				Return GetValue(SelectedItemProperty)
			End Get
			Set(value As Object)
				SetValue(SelectedItemProperty, value)
			End Set
		End Property

		Private Shared ReadOnly ActualItemsPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("ActualItems", GetType(ObservableCollection(Of PaginaViewItem)), GetType(PaginaView), New FrameworkPropertyMetadata(Nothing))
		Public Shared ReadOnly ActualItemsProperty As DependencyProperty = ActualItemsPropertyKey.DependencyProperty
		Public Property ActualItems As ObservableCollection(Of PaginaViewItem)
			Get
				Return GetValue(ActualItemsProperty)
			End Get
			Protected Set(value As ObservableCollection(Of PaginaViewItem))
				SetValue(ActualItemsPropertyKey, value)
			End Set
		End Property

		Public Sub New()
			ActualItems = New ObservableCollection(Of PaginaViewItem)
			InitializeComponent()
		End Sub

		Protected Overrides Sub OnItemsChanged(ByVal e As Specialized.NotifyCollectionChangedEventArgs)
			' The flat list is rebuilt before the base handler runs, so ActualItems already
			' reflects the change at that point.
			UpdateItems()
			MyBase.OnItemsChanged(e)
		End Sub


		Private Sub RaiseItemsLoadedIfShould()
			' For example, one direct page plus a group of three items gives a total of 4, so the
			' event waits until four pages are listed.
			If ActualItems.Count = TotalItemCount() Then
				RaiseEvent ItemsLoaded(Me, EventArgs.Empty)
			End If
		End Sub

		Private CustomItemsControl As VirtualizingStackPanel

		Public Overrides Sub OnApplyTemplate()
			MyBase.OnApplyTemplate()
			CustomItemsControl = CType(Template.FindName("Customs", Me), VirtualizingStackPanel)
			UpdateItems()
		End Sub

		''' <summary>
		''' Until the template is applied, groups contribute nothing. Items that only implement
		''' IPaginaViewItem are skipped, and any other type throws.
		''' </summary>
		Friend Sub UpdateItems() Handles Me.DataContextChanged

			Dim previousSelectedItem = Me.SelectedItem

			ActualItems.Clear()

			If Not CustomItemsControl Is Nothing Then CustomItemsControl.Children.Clear()

			For Each item In Me.Items
				If TypeOf item Is PaginaViewGroupItem Then
					If Not CustomItemsControl Is Nothing Then
						CustomItemsControl.Children.Add(New PaginaViewGroupItem(DirectCast(item, PaginaViewGroupItem), Me))
					End If
				ElseIf TypeOf item Is PaginaViewItem Then
					ActualItems.Add(CType(item, PaginaViewItem))
				ElseIf TypeOf item Is IPaginaViewItem Then
				Else
					Throw New Exception(ValmeZo.Language.Literals.OnlyPaginaViewItemAndPaginaViewGroupItemAreAllowed)
				End If
			Next

			' Restoring the previous item re-runs the lookup, which clears the selection if that
			' item is no longer present.
			SelectedItem = previousSelectedItem

			RaiseItemsLoadedIfShould()

		End Sub

		Friend Sub InsertPaginaViewGroupItems(ByVal group As PaginaViewGroupItem)

			' This index only checks that the group is a direct item; the insert position is
			' computed again further down.
			Dim displayIndex = DisplayItemIndex(group.SourceGroup)

			If displayIndex < 0 Then
				Exit Sub
			End If

			Dim previousSelectedItem = SelectedItem

			Dim changeSelectedItem As Boolean = False

			' The group's earlier pages are removed first so that inserting again does not
			' duplicate them. The loop also notes whether the selected page was among them.
			For Each item In ActualItems.Where(Function(pvi) pvi.SourceGroup Is group.SourceGroup).ToList

				If SelectedPage Is item Then
					changeSelectedItem = True
				End If

				ActualItems.Remove(item)

			Next

			' Later groups may already have inserted their pages while earlier groups have not, so
			' the position counts only pages already present whose owner comes before this group.
			Dim groupPosition = Items.IndexOf(group.SourceGroup)
			' Example: items are page A, group G1 and group G2, and G2's pages are already listed.
			' G1 has position 1, only A counts, so G1's pages start at index 1.
			displayIndex = ActualItems.Where(Function(pvi) Items.IndexOf(If(Items.Contains(pvi), CObj(pvi), CObj(pvi.SourceGroup))) < groupPosition).Count()

			' While the group has fewer realized pages than items, the group element is replaced
			' instead of inserted.
			If group.Paginas.ToList.Count < group.Items.Count Then

				RefrecarGrupo(group)

			Else

				For Each item In group.Paginas()

					' Clearing the DataContext before assigning it again forces a change even when
					' the parent's context is the same object.
					item.DataContext = Nothing
					item.DataContext = CType(item.TemplatedParent, FrameworkElement).DataContext
					item.SourceGroup = group.SourceGroup

					ActualItems.Insert(displayIndex, item)
					displayIndex += 1

				Next

			End If

			' The selection is restored only when the removed pages included the selected one.
			If changeSelectedItem Then SelectedItem = previousSelectedItem

			RaiseItemsLoadedIfShould()

		End Sub

		''' <summary>
		''' The old group element is detached and emptied, and a new one is built from the same
		''' source group.
		''' </summary>
		Private Sub RefrecarGrupo(ByVal [group] As PaginaViewGroupItem)

			CustomItemsControl.Children.Remove([group])
			[group].ItemsSource = Nothing
			CustomItemsControl.Children.Add(New PaginaViewGroupItem([group].SourceGroup, Me))

		End Sub

		Private Function TotalItemCount() As Integer

			Dim total = 0

			For Each item In Items

				If TypeOf item Is PaginaViewGroupItem Then

					total += DirectCast(item, PaginaViewGroupItem).Items.Count

				Else

					total += 1

				End If

			Next

			Return total

		End Function

		Private Function DisplayItemIndex(ByVal group As PaginaViewGroupItem) As Integer
			' Sums the pages that come before the group, counting each direct page as one and each
			' earlier group by its item count. For example, page, group of 2, then the target
			' gives 3; an absent group gives -1.
			Dim skipped = 0

			For Each item In Items

				If item Is group Then
					Return skipped
				ElseIf TypeOf item Is PaginaViewItem Then
					skipped += 1
				ElseIf TypeOf item Is PaginaViewGroupItem Then
					skipped += DirectCast(item, PaginaViewGroupItem).Items.Count
				End If

			Next

			Return -1

		End Function
	End Class
End Namespace
