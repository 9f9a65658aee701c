' Shows a dialog for a join between two tables. In the first table's list the user picks the USING
' columns, and in the second table's list the primary keys. Both properties convert between column
' names and selected column objects in the lists. `OnLoaded` fills the selections from the join
' model and from `Table2.PrimaryKeys`. `GuardarCambios` writes the second selection back as `IsPk`
' flags before the base save runs. Only `UsingColumnsTable` carries `ModelProperty`, so `Table2Pk`
' reaches the table solely through `GuardarCambios`.
Option Strict On
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles
Imports System.ComponentModel
Imports System.Collections.Generic
Imports DorsaVel.Controls
Imports DorsaVel.Controls.Grid
Namespace View
Partial Public Class PanelJoinModel
	Inherits PanelBase

	Public ReadOnly Property Table1Label As String = $"{Literals.Table} 1"
	Public ReadOnly Property Table2Label As String = $"{Literals.Table} 2"

	<ModelProperty> Public Property UsingColumnsTable As IEnumerable(Of String)
		Get
			' Builds a fresh list of the selected columns' names, in selection order, on each
			' read.
			Return DirectCast(ListaTabla1.SelectedItems, IList(Of Object)).Cast(Of ICommonTableColumn).Select(Function(col) col.Name).ToList
		End Get
		Set(value As IEnumerable(Of String))
			Me.SetSelectedColumns(value, Me.Table1.Columns, DirectCast(ListaTabla1.SelectedItems, IList(Of Object)))
		End Set
	End Property

	Public Property Table2Pk As IEnumerable(Of String)
		Get
			Return DirectCast(ListaTabla2.SelectedItems, IList(Of Object)).Cast(Of ICommonTableColumn).Select(Function(col) col.Name).ToList
		End Get
		Set(value As IEnumerable(Of String))
			Me.SetSelectedColumns(value, Me.Table2.Columns, DirectCast(ListaTabla2.SelectedItems, IList(Of Object)))
		End Set
	End Property
	''' <summary>
	''' Each name adds the first column EsEquivalente matches and is skipped when none does; a repeated
	''' name adds it twice. Nothing as values just clears the selection.
	''' </summary>
	Private Sub SetSelectedColumns(values As IEnumerable(Of String), allColumns As IEnumerable(Of ICommonTableColumn), list As IList(Of Object))
		' Clearing first makes the new names replace the selection rather than add to it.
		list.Clear()
		If values IsNot Nothing Then
			For Each colName In values
				Dim match = allColumns.FirstOrDefault(Function(column) column.Name.EsEquivalente(colName))
				If match IsNot Nothing Then list.Add(match)
			Next
		End If
	End Sub

	Public ReadOnly Property Table1AliasWithFullName As String
		Get
			Return BulkAction.GetIdentifier(Table1).AliasWithFullName
		End Get
	End Property
	Public ReadOnly Property Table2AliasWithFullName As String
		Get
			Return BulkAction.GetIdentifier(Table2).AliasWithFullName
		End Get
	End Property
	Public ReadOnly Property Table1 As TableModel
	Public ReadOnly Property Table2 As TableModel
	Private ReadOnly Property BulkAction As BulkAction
	Private ReadOnly Join As JoinModel

	''' <summary>
	''' The constructor is private, so callers reach the panel through `Show`.
	''' </summary>
	Private Sub New(joinItem As JoinModel, firstTable As TableModel, secondTable As TableModel, bulkOperation As BulkAction)
		MyBase.New("JOIN")
		Me.InitializeComponent()
		Me._BulkAction = bulkOperation

		Me.Join = joinItem
		Me._Table1 = firstTable
		Me._Table2 = secondTable
		Me.StartSize = New System.Windows.Size(700, 520)
		Me.AcceptIconVisible = False
		Me.EstablecerViewModel(joinItem, False)
	End Sub
	''' <summary>
	''' Until this runs both selections are empty, and a save at that point would clear every `IsPk`
	''' flag on table 2.
	''' </summary>
	Public Sub OnLoaded() Handles MyBase.Loaded
		Me.UsingColumnsTable = Join.UsingColumnsTable
		Me.Table2Pk = Table2.PrimaryKeys
	End Sub


	Public Overrides Function GuardarCambios() As Boolean
		' The name check ignores case. If the selection is {"Id"} and the columns are ID and Name,
		' ID gets `IsPk` True and Name gets False. `EmptyIfNull` turns a Nothing column list into
		' no work.
		Table2.Columns.EmptyIfNull.ForEach(Sub(col) col.IsPk = Table2Pk.ContainsInsensitive(col.Name))
		Return MyBase.GuardarCambios()
	End Function

	''' <summary>
	''' The result is only the dialog outcome, because the join and table 2's columns are edited in
	''' place.
	''' </summary>
	Public Shared Function Show(joinItem As JoinModel, firstTable As TableModel, secondTable As TableModel, bulkOperation As BulkAction) As Boolean
		Dim panel As New PanelJoinModel(joinItem, firstTable, secondTable, bulkOperation)
		Return panel.MostrarVentana()
	End Function

End Class
End Namespace
