' Shows per-column statistics of a DataTable in a grid panel and lets the user test whether a set
' of columns is a unique key. Show runs a statement through the engine's connection and opens the
' panel on the result. The grid's row-cell context menu gets a "check uniqueness" entry whose
' command receives the grid. CheckUnique maps the selected statistic rows back to columns of the
' stored source table and reports the result in a message box.
Imports System.Windows
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Grid
Imports ValmeZo
Imports Sydadex.Sql

Namespace Paneles
Public Class PanelDataTableStatistics : Inherits PanelBase

    Public Sub New(dt As DataTable)
        MyBase.New(Common.Language.Literals.Statistics)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        SourceDataTable = dt
        ' The source table is kept because the uniqueness check runs against its data, while the
        ' grid shows Statistics, whose rows carry a ColumnName field naming a source column.
        Statistics = dt.Statistics()

        StartSize = New Size(600, 400)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
        BtnAceptarSoloCierra = True

        DataContext = New Clon(Me)
    End Sub

    Public Property Statistics As DataTable

    Private ReadOnly SourceDataTable As DataTable
    Private ReadOnly CheckUniqueCommand As New Comando(AddressOf CheckUnique)

    Private Sub CheckUnique(gridControl As GridControl)
        If gridControl Is Nothing Then Exit Sub

        ' Each selected grid item is a DataRowView of the Statistics table, and its ColumnName
        ' value looks up the matching column in the source table.
        Dim selectedColumns As IEnumerable(Of DataColumn) = (From row As DataRowView In gridControl.SelectedItems
                                                             Let col As DataColumn = SourceDataTable.Columns(row!ColumnName)
                                                             Select col).ToList
        ' With no rows selected, the user is told to select columns and nothing is checked.
        If selectedColumns.IsNullOrEmpty Then
            Common.UserInteraction.Box(Common.Language.Literals.YouMustSelectColumnsToCheck)
            Exit Sub
        End If

        Dim selectedColumnNames = (From col In selectedColumns Select ColumnName = col.ColumnName)

        Dim sb As New Text.StringBuilder
        sb.Append($"{Common.Language.Literals.TheseColumnsTogether} ")
        ' All selected columns are checked together as one combination, not one by one.
        Dim check = SourceDataTable.CheckUniqueCandidates(selectedColumns)
        If check.AreUniqueCandidates Then
            sb.Append(Common.Language.Literals.DoUpperCase)
        Else
            sb.Append(Common.Language.Literals.DoNotUpperCase)
        End If
        sb.AppendLine($" {Common.Language.Literals.AreUniqueCandidatesColon}")
        sb.AppendLine()

        sb.AppendLine(String.Join(", ", selectedColumnNames))

        sb.AppendLine()
        ' The count comes from the same check, so it describes the combined values of the selected
        ' columns.
        sb.AppendLine(String.Format(Common.Language.Literals.ParameterDifferentCombinationsHaveBeenFound, check.DistinctValuesCount))
        Common.UserInteraction.Box(sb.ToString)
    End Sub

    Private Sub TableView_ShowGridMenu(sender As Object, e As GridMenuEventArgs)
        If e.MenuType = GridMenuType.RowCell Then
            ' Only row-cell menus get the entry, placed first; passing the grid as
            ' CommandParameter is what lets CheckUnique read its selection.
            Dim bbi As New BarButtonItem With {.Content = Common.Language.Literals.CheckUniqueness, .Command = CheckUniqueCommand, .CommandParameter = e.MenuInfo.DataControl}
            e.MenuInfo.Menu.Items.Insert(0, bbi)
        End If
    End Sub

    Public Shared Sub Show(ins As IStatement, engine As Common.EngineContext)
        Dim request = New SydadexSqlExecutionRequest(ins, engine)
        VentanaBase.MostrarVentana(New PanelDataTableStatistics(engine.Connection.ExecuteQuery(request)))
    End Sub
End Class
End Namespace
