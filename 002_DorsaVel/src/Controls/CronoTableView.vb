' Extends the DevExpress TableView and implements IGridView on top of it. Context-menu handling,
' clipboard copying and the copy command are handed to a GridViewHelperBase that each instance
' creates in its constructor. The class adds bindable switches for search, developer options and
' changes, with defaults set in the shared constructor. A bound row double-click command receives
' the clicked row's item rather than the grid's click arguments. The underlying DataTable is
' recovered from the grid's ItemsSource for copying and for IGridView callers.
Imports DevExpress.Mvvm
Imports DevExpress.Mvvm.Xpf
Imports DevExpress.Xpf.Grid
Imports System

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Namespace Controls

	''' <summary>
	''' Vista tabla (grid) personalizada, se añade la propiedad ShowSearchControl para que sea controlada desde la vista.
	''' Por defecto la propiedad ShowSearchControl se define a false, se establecerá a true cuando sea pulsado el botón de búsqueda.
	''' </summary>
	Public Class CronoTableView : Inherits TableView : Implements IGridView

#Region "Miembros protegidos"

		Protected _GridViewHelperBase As GridViewHelperBase

		''' <summary>
		''' Called from the constructor, so an override runs before a derived class's own field
		''' initializers and constructor body. Every member that reads _GridViewHelperBase depends
		''' on this having returned a helper.
		''' </summary>
		Protected Overridable Function CreateHelper() As GridViewHelperBase
			Return New GridViewHelperBase(Me)
		End Function

#End Region ' Miembros protegidos

#Region "Comandos"

		Public ReadOnly Property CopyResultCommand As Comando
			Get
				Return _GridViewHelperBase.CopyResultCommand
			End Get
		End Property

#End Region

#Region "Dependency Properties"

		''' <summary>
		''' Registered under the name "ShowSearchControl", which bindings and XAML use. Changes are
		''' handled by a shared method of GridViewHelperBase.
		''' </summary>
		Public Shared ReadOnly ShowSearchPanelProperty As DependencyProperty = DependencyProperty.Register("ShowSearchControl", GetType(Boolean), GetType(CronoTableView), New FrameworkPropertyMetadata(AddressOf GridViewHelperBase.OnShowSearchControlChanged))

		Public Shared ReadOnly ShowDeveloperOptionsProperty As DependencyProperty = DependencyProperty.Register("ShowDeveloperOptions", GetType(Boolean), GetType(CronoTableView), New FrameworkPropertyMetadata)

		''' <summary>
		''' Defaults to True, while ShowSearchControl and ShowDeveloperOptions default to False.
		''' </summary>
		Public Shared ReadOnly AllowChangesProperty As DependencyProperty = DependencyProperty.Register("AllowChanges", GetType(Boolean), GetType(CronoTableView), New FrameworkPropertyMetadata(True))

#Region "Row double click"

		Public Shared ReadOnly RowDoubleClickCommandProperty As DependencyProperty = _
		  DependencyProperty.Register("RowDoubleClickCommand", _
			GetType(ICommand), _
			GetType(CronoTableView), _
			New FrameworkPropertyMetadata(AddressOf OnRowDoubleClickCommandPropertyChanged))

		Public Shadows Property RowDoubleClickCommand() As ICommand
			Get
				Return DirectCast(GetValue(RowDoubleClickCommandProperty), ICommand)
			End Get
			Set(ByVal value As ICommand)
				SetValue(RowDoubleClickCommandProperty, value)
			End Set
		End Property

		Private Shared Sub OnRowDoubleClickCommandPropertyChanged(ctv As CronoTableView, e As DependencyPropertyChangedEventArgs)
			ctv.OnRowDoubleClickCommandChanged(e)
		End Sub

		''' <summary>
		''' The command bound here is kept in this class's property, and the base property gets a
		''' wrapper built from RowClickArgs. For example, a double-click on a row whose item is a
		''' DataRowView passes that DataRowView to the bound command's CanExecute and Execute.
		''' Setting Nothing clears the base command as well.
		''' </summary>
		Private Sub OnRowDoubleClickCommandChanged(e As DependencyPropertyChangedEventArgs)
			If e.NewValue Is Nothing Then
				MyBase.RowDoubleClickCommand = Nothing
			Else
				MyBase.RowDoubleClickCommand = New DelegateCommand(Of RowClickArgs)(Sub(args) Me.RowDoubleClickCommand.Execute(args.Item), Function(args) Me.RowDoubleClickCommand.CanExecute(args.Item))
			End If
		End Sub

#End Region

#End Region ' Dependency properties

		''' <summary>
		''' Type-wide defaults: group summary cascade updates and the conditional formatting and
		''' fixed column menus are on, the group panel is hidden, and the vertical scrollbar appears
		''' only when needed. XAML or styles can still set these per view.
		''' </summary>
		Shared Sub New()
			GridViewHelperBase.OverrideViewMetadata(Of CronoTableView)()
			AllowGroupSummaryCascadeUpdateProperty.OverrideMetadata(GetType(CronoTableView), New FrameworkPropertyMetadata(True))
			AllowConditionalFormattingMenuProperty.OverrideMetadata(GetType(CronoTableView), New FrameworkPropertyMetadata(True))
			AllowFixedColumnMenuProperty.OverrideMetadata(GetType(CronoTableView), New FrameworkPropertyMetadata(True))
			ShowGroupPanelProperty.OverrideMetadata(GetType(CronoTableView), New FrameworkPropertyMetadata(False))
			VerticalScrollbarVisibilityProperty.OverrideMetadata(GetType(CronoTableView), New FrameworkPropertyMetadata(ScrollBarVisibility.Auto))
		End Sub

#Region "Properties"

#Region "DevExpress properties"

		Public Shadows Property ShowSearchControl As Boolean Implements IGridView.ShowSearchControl
			Get
				Return GetValue(ShowSearchPanelProperty)
			End Get
			Set(value As Boolean)
				SetValue(ShowSearchPanelProperty, value)
			End Set
		End Property

#End Region ' DevExpress properties

		''' <summary>
		''' Mostrar las opciones de desarrollador
		''' </summary>
		Public Property ShowDeveloperOptions As Boolean Implements IGridView.ShowDeveloperOptions
			Get
				Return GetValue(ShowDeveloperOptionsProperty)
			End Get
			Set(value As Boolean)
				SetValue(ShowDeveloperOptionsProperty, value)
			End Set
		End Property

		Public Property AllowChanges As Boolean Implements IGridView.AllowChanges
			Get
				Return GetValue(AllowChangesProperty)
			End Get
			Set(value As Boolean)
				SetValue(AllowChangesProperty, value)
			End Set
		End Property

#End Region ' Propiedades

		Public ReadOnly Property DataTable As DataTable Implements IGridView.DataTable
			Get
				' A DataTable source is returned as is, and a DataView source returns its whole
				' Table. For example, a view filtered to 3 of 10 rows still yields the 10-row
				' table. Any other source, or a missing Grid, gives Nothing.
				If TypeOf Grid?.ItemsSource Is DataTable Then
					Return Grid?.ItemsSource
				ElseIf TypeOf Grid?.ItemsSource Is DataView Then
					Dim pDataView As DataView = Grid?.ItemsSource

					Return pDataView.Table
				End If

				Return Nothing

			End Get
		End Property

		''' <summary>
		''' Implementaciíon de IGridView que expone las columnas del grid.
		''' </summary>
		Public ReadOnly Property GridColumns As IEnumerable(Of GridColumnBase) Implements IGridView.GridColumns
			Get
				Return Columns
			End Get
		End Property

		Public Sub New()
			_GridViewHelperBase = CreateHelper()

		End Sub

		Protected Overridable Sub OnShowGridMenu(sender As Object, e As GridMenuEventArgs) Handles MyBase.ShowGridMenu
			_GridViewHelperBase.OnShowGridMenu(sender, e)
		End Sub

		Protected Overrides Function RaiseCopyingToClipboard(e As CopyingToClipboardEventArgsBase) As Boolean

			' With a DataTable source, the helper copies everything through
			' CopySelection(CopyTypes.All) and True is returned. Other sources return False and do
			' not call the base method.
			If Not DataTable Is Nothing Then
				_GridViewHelperBase.CopySelection(CopyTypes.All)
				Return True
			End If

			Return False

		End Function

		Public Event ExportStartedEvent As EventHandler Implements IGridView.ExportStartedEvent

		Public Event ExportFinishedEvent As EventHandler Implements IGridView.ExportFinishedEvent
		''' <summary>
		''' Implementación de la interfaz para elevar el evento de inicio de la exportación al fichero.
		''' </summary>
		Private Sub RaiseExportStarted() Implements IGridView.RaiseExportStarted

			RaiseEvent ExportStartedEvent(Me, Nothing)
		End Sub

		''' <summary>
		''' Implementación de la interfaz para elevar el evento de finalización de la exportación al fichero.
		''' </summary>
		Private Sub RaiseExportFinished() Implements IGridView.RaiseExportFinished

			RaiseEvent ExportFinishedEvent(Me, Nothing)
		End Sub

		Public Function GetCellText(ByVal rowHandle As Integer, ByVal visibleColumnIndex As Integer) As String Implements IGridView.GetCellText
			Return GetRowCellDisplayText(rowHandle, visibleColumnIndex)
		End Function

	End Class

End Namespace
