' A tree node for a table model inside a BulkAction, with commands to edit, edit a query, preview
' source values, delete, and drag. The BulkAction supplies the engine context for previews and is
' handed to the edit dialogs. After a successful edit the text is reset from the table identifier.
Imports System.Windows
Imports System.Windows.Input
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
    Public Class NodeEditableTableModel
        Inherits NodeTableModelEtl
        Implements INodeReorganizable(Of ITableModel)


        Private ReadOnly _dataModel As BulkAction
        Private ReadOnly EditCommand As Comando =
            New Comando(Literals.Properties, Sub() Edit()) With
            {
                .Icono = Recursos.BitmapImage("/Resources/img/16x16/pencil.png")
            }
        Private ReadOnly EditQueryCommand As Comando =
            New Comando(Literals.EditQuery, Sub() EditQuery(), Function() TypeOf Table Is QueryTableModel) With
            {
                .Icono = Recursos.BitmapImage("/Resources/img/16x16/pencil.png"),
                .BindVisibility = True
            }
        Private ReadOnly ShowSourceValuesCommand As New Comando(Literals.ShowSourceValues, Sub() ShowSourceValues())
        ''' <summary>
        ''' The caption is formatted with VALUES_LIMIT, so the caption and the TOP clause stay in
        ''' step.
        ''' </summary>
        Private ReadOnly ShowSourceValuesLimitCommand As New Comando(String.Format(Literals.ShowSourceValuesParenthesesOnlyParameterRows, VALUES_LIMIT), Sub() ShowSourceValuesLimit())
        Private ReadOnly DeleteCommand As Comando =
            New Comando(Literals.Delete, Sub() Delete()) With
            {
                .Icono = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")
            }
        Private Const VALUES_LIMIT As Integer = 1000

        Private ReadOnly Property Item As ITableModel Implements INodeReorganizable(Of ITableModel).Item
            Get
                Return Table
            End Get
        End Property

        Sub New(table As ITableModel, dataModel As BulkAction, p As Proyecto)
            MyBase.New(table, p)
            Me._dataModel = dataModel
            Me.Dropable = True

            ' Field initializers run after MyBase.New, so these fields are already set here. They
            ' go ahead of the base class commands, with a Nothing entry between the two groups.
            Comandos = {EditCommand, EditQueryCommand, ShowSourceValuesCommand, ShowSourceValuesLimitCommand, DeleteCommand, Nothing}.Concat(Comandos.EmptyIfNull)
        End Sub

        Private Sub ShowSourceValues()
            Dim engineContext = _dataModel.GetEngineContext(DirectCast(Table, TableModel))
            Dim sydadexSql = Table.Cast(Of TableModel).GetSydadexSql
            Dim consulta = sydadexSql.ToSydadexConsulta
            ' The catalog is set before SydadexSql is read, so the preview runs against the engine
            ' context's first catalog.
            consulta.Catalog = engineContext.FirstCatalog
            PanelValores.ShowDialog(New PanelValuesOptions() With {.EngineContext = engineContext, .SydadexSql = consulta.SydadexSql})
        End Sub
        Private Sub ShowSourceValuesLimit()
            Dim engineContext = _dataModel.GetEngineContext(DirectCast(Table, TableModel))
            Dim sydadexSql = Table.Cast(Of TableModel).GetSydadexSql
            Dim consulta = sydadexSql.ToSydadexConsulta
            consulta.Catalog = engineContext.FirstCatalog
            ' The local from the previous step is reused here: with VALUES_LIMIT at 1000 the
            ' result is "SELECT TOP 1000 *", a line break, then the query text rebuilt against the
            ' first catalog.
            sydadexSql = $"SELECT TOP {VALUES_LIMIT} *" & vbNewLine & consulta.SydadexSql
            PanelValores.ShowDialog(New PanelValuesOptions() With {.EngineContext = engineContext, .SydadexSql = sydadexSql})
        End Sub
        Private Sub EditQuery()
            ' Columns are reloaded from the source only when the dialog returns True.
            If ShowEditQueryDialog(Table.Cast(Of QueryTableModel), _dataModel, Project) Then
                Table.Cast(Of QueryTableModel).UpdateColumnsFromSource(_dataModel)
                UpdateText()
            End If
        End Sub
        Private Sub Edit()
            If ShowEditDialog(Table.Cast(Of TableModel), _dataModel, Project) Then
                UpdateText()
            End If
        End Sub
        Private Sub UpdateText()
            Texto = Table.Identifier.FullName
        End Sub
        Private Sub Delete()
            ' The node is removed from its parent only if the user confirms; the question quotes
            ' the current text.
            If UserInteraction.Question(String.Format(Literals.AskDeleteParameterBetweenQuotes, Texto)) Then
                Me.RemoveFromParent()
            End If
        End Sub

        Protected Overrides Sub OnPreviewMouseMove(e As MouseEventArgs)
            ' Returns early when no drag helper is set or the helper says this move does not start
            ' a drag.
            If DragDropHelper Is Nothing OrElse Not DragDropHelper.CanDoDragDrop(e) Then
                Return
            End If

            ' The data carries three formats: the drop text, the node under its own runtime type,
            ' and the table under the TableModel type, so a drop target can pick the one it needs.
            Dim dragData As New DataObject()
            dragData.SetData(DataFormats.Text, TextoDrop)
            dragData.SetData(Me.GetType(), Me)
            dragData.SetData(GetType(TableModel), Table)
            DragDropHelper.DoDragDrop(dragData, Me)
        End Sub
    End Class

End Namespace
