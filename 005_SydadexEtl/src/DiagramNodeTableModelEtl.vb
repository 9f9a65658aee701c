' A diagram node for one table in an ETL entity diagram, with a right-click menu of commands and
' support for dropping a table onto it to create a join. The main constructor gets commands from
' the table's statement info when there is one, or else default text commands. For bulk-action
' models it also puts edit, query and join commands first. Query commands send SQL built from the
' node's table identifier to a handler created from the execution options. Join commands change
' the join list of a TableModel and then refresh the diagram and its view.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Paneles
Imports Sydadex.Etl.View
Imports DevExpress.Xpf.Bars
Imports System.Windows
Public Class DiagramNodeTableModelEtl
    Inherits DiagramNodeTableModel
    ''' <summary>
    ''' Nothing when no statement info was passed or found in the project; the constructor then
    ''' falls back to default text commands.
    ''' </summary>
    Private ReadOnly Property Table As TableStatementInfo
    Private ReadOnly Property Project As Proyecto
    Private ReadOnly Property ExecutionOptions As ProjectExecutionOptions
    ''' <summary>
    ''' Main constructor, which every other constructor calls; executionOptions must not be Nothing
    ''' because Project is read from it.
    ''' </summary>
    Sub New(diagramNode As EntityDiagram, table As TableStatementInfo, executionOptions As ProjectExecutionOptions)
        MyBase.New(diagramNode)
        Me._Table = table
        Me._Project = executionOptions.Project
        Me._ExecutionOptions = executionOptions
        ' Drops are accepted only when this node's table is a TableModel, the same condition
        ' OnDrop checks before making a join.
        Me.AllowDrop = TypeOf diagramNode.Table Is TableModel
        ' Each child goes through the two-argument constructor, which looks up its statement info
        ' in the project by the child's table identifier.
        Me.ChildrenBuilder = Function(child) New DiagramNodeTableModelEtl(child, executionOptions)
        Dim comandos As IEnumerable(Of Comando) = Nothing
        If table IsNot Nothing Then
            comandos = ExtensionesDeStatementInfo.Comandos(table, executionOptions)
        Else
            comandos = ExtensionesDeTabla.CreateDefaultTextCommands(Me, executionOptions, diagramNode.TableIdentifier.ToString())
        End If
        ' Only bulk-action models get the fixed commands, because Edit, JoinProperties, DeleteJoin
        ' and OnDrop all cast DataModel to BulkAction.
        If TypeOf Me.DataModel Is BulkAction Then
            comandos = {EditCommand, JoinPropertiesCommand, ShowValuesCommand, ShowValuesLimitCommand, CountValuesCommand, ShowStatisticsCommand, DeleteJoinCommand, Nothing}.Concat(comandos)
        End If
        BarManager.SetDXContextMenu(Me, DXFunctions.CrearPopUpMenu(comandos))
    End Sub

    ''' <summary>
    ''' VB runs these field initializers right after MyBase.New and before the rest of the
    ''' constructor body, so the commands already exist when the constructor reads them.
    ''' </summary>
    Private ReadOnly EditCommand As New Comando(ValmeZo.Language.Literals.Edit, AddressOf Me.Edit) With {.Icono = DorsaVel.Recursos.BitmapImage("/Resources/img/16x16/pencil.png")}
    Private ReadOnly ShowValuesCommand As New Comando(ValmeZo.Language.Literals.ShowValues, AddressOf Me.ShowValues) With {.Icono = DorsaVel.Recursos.BitmapImage("/Resources/img/16x16/view.png")}
    Private ReadOnly ShowValuesLimitCommand As New Comando(ValmeZo.Language.Literals.ShowValuesParenthesesOnlyThousandRows, AddressOf Me.ShowValuesLimit) With {.Icono = DorsaVel.Recursos.BitmapImage("/Resources/img/16x16/view.png")}
    Private ReadOnly CountValuesCommand As New Comando(ValmeZo.Language.Literals.CountValues, AddressOf Me.CountValues)
    ''' <summary>
    ''' Table is read when the command runs, and its identifier's full name tells the statistics
    ''' panel which table to show.
    ''' </summary>
    Private ReadOnly ShowStatisticsCommand As New Comando(ValmeZo.Language.Literals.ShowStatistics, Sub() Me.ExecutionOptions.CreateExecutionHandler.ShowStatistics(New PanelDataTableStatisticsOptions With {.TableName = Table.Identifier.FullName})) With {.Icono = DorsaVel.Recursos.BitmapImage("/Resources/img/16x16/document_pulse.png")}
    ''' <summary>
    ''' Shown only for a TableModel node that has a parent, because the join it edits is looked up
    ''' in the parent table's joins.
    ''' </summary>
    Private ReadOnly JoinPropertiesCommand As New Comando(ValmeZo.Language.Literals.JoinProperties, AddressOf Me.JoinProperties, Function() TypeOf EntityDiagram.Table Is TableModel AndAlso EntityDiagram.ParentNode IsNot Nothing) With {.BindVisibility = True}
    Private ReadOnly DeleteJoinCommand As New Comando(ValmeZo.Language.Literals.DeleteJoin, AddressOf Me.DeleteJoin, Function() TypeOf EntityDiagram.Table Is TableModel AndAlso EntityDiagram.ParentNode IsNot Nothing) With {.Icono = DorsaVel.Recursos.BitmapImage("/Resources/img/16x16/delete2.png"), .BindVisibility = True}

    Sub New(table As TableStatementInfo, model As IDataModel, tableInfo As TableInfo, executionOptions As ProjectExecutionOptions)
        Me.New(New EntityDiagram(tableInfo, model), table, executionOptions)
    End Sub

    Sub New(diagramNode As EntityDiagram, executionOptions As ProjectExecutionOptions)
        ' If Project is Nothing, the statement info is Nothing too, and the main constructor uses
        ' default text commands.
        Me.New(diagramNode, executionOptions.Project?.BuscarTabla(diagramNode.TableIdentifier.ToString()), executionOptions)
    End Sub

    Sub New(diagramNode As EntityDiagram, p As Proyecto)
        ' Execution options come from the node's table when it is a TableInfo, and otherwise from
        ' the project's defaults.
        Me.New(diagramNode, p?.BuscarTabla(diagramNode.TableIdentifier.ToString()), If(TypeOf diagramNode.Table Is TableInfo, diagramNode.Table.Cast(Of TableInfo).ProjectExecutionOptions(p), p.DefaultExecutionOptions))
    End Sub

    Private Sub ShowValues()
        ExecutionOptions.CreateExecutionHandler.ExecuteQuery(Me.EntityDiagram.TableIdentifier.SelectAllSql)
    End Sub

    Private Sub ShowValuesLimit()
        ' The 1000-row limit matches the command's "only thousand rows" label.
        ExecutionOptions.CreateExecutionHandler.ExecuteQuery(Me.EntityDiagram.TableIdentifier.SelectTopSql(1000))
    End Sub

    Private Sub CountValues()
        ExecutionOptions.CreateExecutionHandler.ExecuteQuery(Me.EntityDiagram.TableIdentifier.SelectCountSql())
    End Sub
    Private Sub JoinProperties()
        ' The diagram is refreshed only when the dialog returns True.
        If PanelJoinModel.Show(CType(GetParentJoin(), JoinModel), CType(Me.EntityDiagram.ParentNode.Table, TableModel), CType(Me.EntityDiagram.Table, TableModel), CType(Me.DataModel, BulkAction)) Then
            Me.EntityDiagram.RefreshDiagram()
            Me.DiagramView.UpdateDiagramView()
        End If
    End Sub
    Private Function GetParentJoin() As IJoinModel
        ' The match compares each join's ParentName with this node's full table name, the same
        ' name OnDrop gives a new join; First throws if no join matches.
        Return CType(Me.EntityDiagram.ParentNode.Table, TableModel).Joins.First(Function(j) j.ParentName.EsEquivalente(Me.EntityDiagram.TableIdentifier.FullName))
    End Function


    Private Sub DeleteJoin()
        Dim parentTable As TableModel = CType(Me.EntityDiagram.ParentNode.Table, TableModel)
        Dim join As IJoinModel = GetParentJoin()
        ' The parent's join list is replaced by a new list that leaves out this join.
        parentTable.Joins = parentTable.Joins.ExceptOne(CType(join, JoinModel)).ToList
        ' The parent node is refreshed, because the join belonged to the parent table and not to
        ' this node.
        Me.EntityDiagram.ParentNode.RefreshDiagram()
        Me.DiagramView.UpdateDiagramView()
    End Sub

    Protected Overrides Sub OnDrop(e As DragEventArgs)
        Dim droppedTable As TableModel = DirectCast(e.Data.GetData(GetType(TableModel)), TableModel)
        ' Drops onto nodes that are not TableModel, and payloads that are not TableModel, are
        ' ignored.
        If TypeOf Me.EntityDiagram.Table Is TableModel AndAlso droppedTable IsNot Nothing Then
            Try
                ' ParentName holds the dropped table's full name, which GetParentJoin later
                ' matches to find this join again.
                Dim join As JoinModel = New JoinModel With {.ParentName = droppedTable.Identifier.FullName}
                ' Columns are loaded from the source first when they are missing, and the join
                ' dialog opens only if there are columns afterwards.
                If droppedTable.Columns.IsNullOrEmpty Then
                    droppedTable.UpdateColumnsFromSource(CType(Me.DataModel, BulkAction))
                End If
                If droppedTable.Columns.IsNotNullOrEmpty AndAlso PanelJoinModel.Show(join, CType(Me.EntityDiagram.Table, TableModel), droppedTable, CType(Me.DataModel, BulkAction)) Then
                    Dim table As TableModel = Me.EntityDiagram.Table.Cast(Of TableModel)
                    ' The join is added by assigning a new list that has it at the end.
                    table.Joins = table.Joins.ConcatOne(join).ToList
                    Me.EntityDiagram.RefreshDiagram()
                    Me.DiagramView.UpdateDiagramView()
                End If
            Catch ex As Exception
                UserInteraction.Box(ex)
            End Try
        End If
    End Sub

    Private Sub Edit()
        ExtensionesDeTableModel.ShowEditDialog(Me.EntityDiagram.Table.Cast(Of TableModel), CType(Me.DataModel, BulkAction), Project)
    End Sub

End Class
