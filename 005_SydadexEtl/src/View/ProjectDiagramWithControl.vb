' Hosts a data model diagram and a table preview control taken from a XAML template. It refreshes
' the diagram's tables when the bound project raises ProjectFilesChanged, and mirrors the
' preview's column and row counts into read-only properties. The event subscription follows the
' control's lifetime: it is attached on Loaded, removed on Unloaded, and moved to the new project
' when Project changes while loaded. A refresh arriving while the control is hidden, or a period
' spent unloaded, is remembered in a flag and carried out when the control becomes visible again.
Namespace View
	Public Class ProjectDiagramWithControl
		Inherits Control

		Public Shared ReadOnly ProjectProperty As DependencyProperty = DependencyProperty.Register("Project", GetType(Proyecto), GetType(ProjectDiagramWithControl), New FrameworkPropertyMetadata(AddressOf OnProjectPropertyChanged))
		Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(ITableModel), GetType(ProjectDiagramWithControl))
		''' <summary>
		''' These are read-only dependency properties. Only this class can set them, through the
		''' private keys, while bindings read the public properties.
		''' </summary>
		Private Shared ReadOnly CurrentColumnsCountPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("CurrentColumnsCount", GetType(String), GetType(ProjectDiagramWithControl), New FrameworkPropertyMetadata(Nothing))
		Public Shared ReadOnly CurrentColumnsCountProperty As DependencyProperty = CurrentColumnsCountPropertyKey.DependencyProperty
		Private Shared ReadOnly CurrentRowsCountPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("CurrentRowsCount", GetType(String), GetType(ProjectDiagramWithControl), New FrameworkPropertyMetadata(Nothing))
		Public Shared ReadOnly CurrentRowsCountProperty As DependencyProperty = CurrentRowsCountPropertyKey.DependencyProperty
		Private DataModelDiagram As DataModelDiagramControl
		Private WithEvents TablePreviewInfoControl As TablePreviewInfoControl

		''' <summary>
		''' Set when a refresh was skipped or may have been missed. It is cleared when the refresh
		''' runs on becoming visible.
		''' </summary>
		Private _NeedRefreshTables As Boolean

		Shared Sub New()

			Dim rs = New ResourceDictionary() With {
				.Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/ProjectDiagramControlTemplate.xaml", UriKind.Absolute)
			}

			TemplateProperty.OverrideMetadata(GetType(ProjectDiagramWithControl), New FrameworkPropertyMetadata(rs(GetType(ProjectDiagramWithControl))))

		End Sub

		Public Property Project() As Proyecto
			Get
				Return GetValue(ProjectProperty)
			End Get
			Set(ByVal value As Proyecto)
				SetValue(ProjectProperty, value)
			End Set
		End Property

		Public Property SelectedItem() As ITableModel
			Get
				Return GetValue(SelectedItemProperty)
			End Get
			Set(ByVal value As ITableModel)
				SetValue(SelectedItemProperty, value)
			End Set
		End Property

		Public Property CurrentColumnsCount As String
			Get
				Return GetValue(CurrentColumnsCountProperty)
			End Get
			Private Set
				SetValue(CurrentColumnsCountPropertyKey, Value)
			End Set
		End Property

		Public Property CurrentRowsCount As String
			Get
				Return GetValue(CurrentRowsCountProperty)
			End Get
			Private Set
				SetValue(CurrentRowsCountPropertyKey, Value)
			End Set
		End Property

		Private Shared Sub OnProjectPropertyChanged(pdwc As ProjectDiagramWithControl, e As DependencyPropertyChangedEventArgs)

			' The handler is taken off the old project even if it was never attached. Removing a
			' delegate that is not subscribed does nothing.
			If e.OldValue IsNot Nothing Then
				RemoveHandler DirectCast(e.OldValue, Proyecto).ProjectFilesChanged, AddressOf pdwc.OnProjectFilesChanged
			End If
			' Only a loaded control subscribes here. An unloaded one subscribes later, in
			' OnLoaded.
			If e.NewValue IsNot Nothing AndAlso pdwc.IsLoaded Then
				AddHandler DirectCast(e.NewValue, Proyecto).ProjectFilesChanged, AddressOf pdwc.OnProjectFilesChanged
			End If

		End Sub

		Public Sub New()
			MyBase.New()

		End Sub

		Public Overrides Sub OnApplyTemplate()

			MyBase.OnApplyTemplate()

			Me.DataModelDiagram = ExtensionesDeControl.FindTemplateElement(Of DataModelDiagramControl)(Me, "PART_DiagramControl")
			Me.TablePreviewInfoControl = ExtensionesDeControl.FindTemplateElement(Of TablePreviewInfoControl)(Me, "PART_TablePreviewInfoControl")

		End Sub

		Public Sub RefreshTables()
			Dim ddm As DataModelDiagramControl = Me.DataModelDiagram
			' Before the template is applied, or if the template lacks PART_DiagramControl, there
			' is nothing to refresh.
			If ddm IsNot Nothing Then
				ddm.RefreshTables()
			End If
		End Sub

		Private Sub OnProjectFilesChanged(sender As Object, e As EventArgs)

			' Invoke runs the work on the control's dispatcher thread and waits for it. This way
			' IsVisible and the diagram are touched on that thread whatever thread raised the
			' event.
			Dispatcher.Invoke(Sub()

													If IsVisible Then
														RefreshTables()
													Else
														Me._NeedRefreshTables = True
													End If

												 End Sub)

		End Sub

		Private Sub OnIsVisibleChanged() Handles Me.IsVisibleChanged

			If Me._NeedRefreshTables AndAlso IsVisible Then
				Me._NeedRefreshTables = False
				RefreshTables()
			End If

		End Sub

		Private Sub OnLoaded() Handles Me.Loaded

			Dim p As Proyecto = Me.Project
			If p IsNot Nothing Then
				' Removing before adding keeps repeated Loaded events from stacking duplicate
				' subscriptions.
				RemoveHandler p.ProjectFilesChanged, AddressOf OnProjectFilesChanged
				AddHandler p.ProjectFilesChanged, AddressOf OnProjectFilesChanged
			End If

		End Sub

		Private Sub OnUnloaded() Handles Me.Unloaded

			Dim p As Proyecto = Me.Project
			If p IsNot Nothing Then
				RemoveHandler p.ProjectFilesChanged, AddressOf OnProjectFilesChanged
				' Changes made while unloaded are not heard, so the tables are refreshed when shown again.
				Me._NeedRefreshTables = True
			End If

		End Sub

		''' <summary>
		''' TablePreviewInfoControl is declared WithEvents, so this handler follows whichever
		''' preview control OnApplyTemplate finds.
		''' </summary>
		Private Sub OnTablePreviewColumnsAndRowsChanged() Handles TablePreviewInfoControl.ColumnsAndRowsChanged

			Me.CurrentColumnsCount = TablePreviewInfoControl.CurrentColumnsCount
			Me.CurrentRowsCount = TablePreviewInfoControl.CurrentRowsCount

		End Sub

	End Class

End Namespace
