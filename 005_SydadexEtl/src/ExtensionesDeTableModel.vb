' Opens viewing and editing panels for table models that belong to a bulk action. The value panels
' query the model's data source with a select-all or top-N statement. ShowEditDialog picks the
' editor panel by the model's concrete type and, when the user accepts, refreshes the model's
' columns from its source. ShowEditQueryDialog edits a query model against its catalog, and
' ProjectExecutionOptions builds options from a table's own data source.
Imports ValmeZo.Language
Imports DorsaVel
Imports ValmeZo
Imports Crono.Sql

Public Module ExtensionesDeTableModel
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ShowValues(ByVal tableModel As TableModel, ByVal bulk As BulkAction)
        Wpf.Paneles.PanelValores.Show(bulk.GetDataSource(tableModel), tableModel.Identifier.SelectAllSql)
    End Sub
    <System.Runtime.CompilerServices.Extension()>
    Public Sub ShowSourceValuesLimit(ByVal tablemodel As TableModel, ByVal bulk As BulkAction, ByVal limit As Integer)
        Wpf.Paneles.PanelValores.Show(bulk.GetDataSource(tablemodel), tablemodel.Identifier.SelectTopSql(limit))
    End Sub

    <System.Runtime.CompilerServices.Extension()>
    Public Function ShowEditDialog(ByVal tableModel As TableModel, ByVal bulk As BulkAction, ByVal p As Proyecto) As Boolean
        ' Columns are updated only when the dialog returns True, so a cancelled edit leaves them
        ' as they were.
        If ShowEditDialogInternal(tableModel, bulk, p) Then
            tableModel.UpdateColumnsFromSource(bulk)
            Return True
        Else
            Return False
        End If
    End Function

    Private Function ShowEditDialogInternal(ByVal tableModel As TableModel, ByVal bulk As BulkAction, ByVal p As Proyecto) As Boolean
        ' Name and SQL models receive their source from the bulk action, query models receive the
        ' whole bulk action, and any other type returns False without showing anything.
        If TypeOf tableModel Is NameTableModel Then
            Dim ds = bulk.GetSource(tableModel)
            Return View.PanelNameTableModel.Show(DirectCast(tableModel, NameTableModel), ds, p)
        ElseIf TypeOf tableModel Is SqlTableModel Then
            Dim ds = bulk.GetSource(tableModel)
            Return View.PanelSqlTableModel.Show(DirectCast(tableModel, SqlTableModel), ds, p)
        ElseIf TypeOf tableModel Is QueryTableModel Then
            Return View.PanelQueryTableModel.Show(DirectCast(tableModel, QueryTableModel), bulk, p)
        Else
            Return False
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ShowEditQueryDialog(ByVal tableModel As QueryTableModel, ByVal bulk As BulkAction, ByVal p As Proyecto) As Boolean
        ' The source must be a CatalogDefinition; its text is deserialized into the catalog the
        ' query panel works with, and its Guid and location are passed along too.
        Dim def = DirectCast(bulk.GetSource(tableModel), CatalogDefinition)
        Dim c = def.ReadAllText.CronoDeserialize(Of Common.ICommonCatalog)
        Dim e As New Reports.PanelQueryPropertiesOptions(tableModel.Query, c, def.Location) With {.CatalogGuid = def.Guid}
        Dim q As New Reports.PanelQueryProperties(e)
        If q.ShowDialog Then
            tableModel.Query = q.Query
            ' On accept, the target table name follows the new query's name.
            tableModel.TargetTableName = tableModel.Query.Name
            Return True
        Else
            Return False
        End If
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ProjectExecutionOptions(ByVal tableModel As ITableModel, ByVal p As Proyecto) As ProjectExecutionOptions
        ' For a TableInfo the second constructor argument is True only when it has no data source;
        ' any other model always passes True with no data source set.
        If TypeOf tableModel Is TableInfo Then
            Dim ds = tableModel.Cast(Of TableInfo).DataSource
            Return New ProjectExecutionOptions(p, ds Is Nothing) With {.DataSource = ds}
        Else
            Return New ProjectExecutionOptions(p, True)
        End If
    End Function

End Module
