' Leaf nodes for a table model: a join node shown as table and parent name, and a column node
' whose icons show key role and data type. A column node can make the selected columns the table's
' whole primary key and then refreshes its parent. The callback it passes to ColumnInfo commands
' also refreshes the parent.
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel

Namespace View
    Public Class NodeJoinModel
        Inherits Nodo

        Sub New(join As IJoinModel, table As ITableModel, p As Proyecto)
            ' For example, a table dbo.Orders joined to Customers reads "dbo.Orders -> Customers".
            Texto = $"{table.Identifier.FullName} -> {join.ParentName}"
            Icono = Recursos.BitmapImage("/Resources/img/16x16/key_db.png")
        End Sub
    End Class

    Public Class NodeTableColumnModel
        Inherits Nodo

        Public ReadOnly Column As ICommonTableColumn
        Public ReadOnly Table As ITableModel
        Private ReadOnly Project As Proyecto
        Private ReadOnly SetAsPkCommand As New Comando(Literals.SetAsKeyField, Sub() SetAsPK(), Function() TypeOf Table Is TableModel) With {.BindVisibility = True}

        Sub New(col As ICommonTableColumn, tableModel As ITableModel, p As Proyecto)
            Me.Column = col
            Me.Table = tableModel
            Me.Project = p
            Texto = col.Name

            If TypeOf col Is ColumnInfo Then
                Dim info As ColumnInfo = DirectCast(col, ColumnInfo)
                ' For ColumnInfo the description replaces the name as the displayed text, and the
                ' raw column name is used for drops.
                TextoDrop = info.ColumnName
                Texto = info.Descripcion
                Comandos = info.Commands(p, info.DataSource, AddressOf OnDropColumn)
            End If

            ' SetAsPkCommand is put first, ahead of any ColumnInfo commands.
            Comandos = {SetAsPkCommand}.Concat(Comandos.EmptyIfNull)
            RefreshIconAndToolTip()
        End Sub

        Private Sub SetAsPK()
            Dim lista As List(Of ICommonTableColumn) = TreeViewExtendido.SelectedItems(Of NodeTableColumnModel).
                Select(Function(node) node.Column).ToList
            ' If the clicked column is not in the selection, only that column is used. With A and
            ' B selected, right-clicking C makes C the sole key, while right-clicking A keeps A
            ' and B.
            If Not lista.Contains(Column) Then
                lista = {Column}.ToList
            End If

            ' Every column is assigned, so columns outside the list lose IsPk and the key is
            ' replaced rather than extended.
            For Each tableColumn In Table.Cast(Of TableModel).Columns
                tableColumn.IsPk = lista.Contains(tableColumn)
            Next

            NodoPadre.Actualizar()
        End Sub
        Private Sub RefreshIconAndToolTip()
            Dim iconoKey As ImageSource = Nothing
            Dim iconoColumn As ImageSource = Nothing

            If Not Column.DataType.IsNullOrEmpty() Then
                iconoColumn = Column.DataType.ToSqlDbDatatype.Icon()
            Else
                iconoColumn = Recursos.BitmapImage("/Resources/img/16x16/db_field_unknown.png")
            End If

            If TypeOf Column Is ColumnInfo Then
                Dim col = DirectCast(Column, ColumnInfo)
                ToolTip = col.LongDescription

                ' Only one key icon is chosen, in the order primary, business, foreign, index; if
                ' none applies, the key slot stays Nothing.
                If col.IsPk Then
                    iconoKey = Recursos.BitmapImage("/Resources/img/16x16/key1.png")
                ElseIf col.IsBk Then
                    iconoKey = Recursos.BitmapImage("/Resources/img/16x16/key_db_green.png")
                ElseIf col.IsFK Then
                    iconoKey = Recursos.BitmapImage("/Resources/img/16x16/key_db.png")
                ElseIf col.IsIndex Then
                    iconoKey = Recursos.BitmapImage("/Resources/img/16x16/key_db_blue.png")
                End If

                Icons = {iconoKey, iconoColumn}
            ElseIf TypeOf Column Is CommonTableColumn Then
                If Column.IsPk Then
                    iconoKey = Recursos.BitmapImage("/Resources/img/16x16/key1.png")
                End If
                Icons = {iconoKey, iconoColumn}
            Else
                ' Other column types get only the data-type icon.
                Icono = iconoColumn
            End If
        End Sub

        Private Sub OnDropColumn()
            If NodoPadre IsNot Nothing Then NodoPadre.Actualizar()
        End Sub

    End Class
End Namespace
