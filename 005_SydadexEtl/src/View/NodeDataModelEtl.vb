' Tree node for an ETL data model that also holds table models. Its commands come from the model
' for the project, and each refresh rebuilds them and clears the popup items. A bulk action gets
' editable table child nodes, and any other model gets plain ETL table nodes. Add, insert and
' remove change the model only for a bulk action, and each one replaces its Tables with a new
' list.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports DevExpress.Xpf.Bars


Namespace View

    Public Class NodeDataModelEtl
        Inherits NodeDataModel
        Implements INodeContainer(Of ITableModel)

        Protected ReadOnly Project As Proyecto

        Public Sub New(model As Common.IDataModel, p As Proyecto)
            MyBase.New(model)
            Me.Project = p
            Me.Comandos = model.Commands(Me.Project, Me)
            If TypeOf model Is BulkAction Then
                ConstructorNodos = Function(o) New NodeEditableTableModel(CType(o, Common.ITableModel), model, p)
            Else
                ConstructorNodos = Function(o) New NodeTableModelEtl(CType(o, Common.ITableModel), p)
            End If
        End Sub

        Public Sub AddItemInModel(item As Common.ITableModel) Implements INodeContainer(Of ITableModel).AddItemInModel
            If TypeOf DataModel Is Common.BulkAction Then
                ' EmptyIfNull lets the first add work while Tables is still Nothing.
                Me.DataModel.Cast(Of Common.BulkAction).Tables = Me.DataModel.Cast(Of Common.BulkAction).Tables.EmptyIfNull.ConcatOne(item).ToList()
            End If
        End Sub

        Public Sub InsertItemInModel(item As Common.ITableModel, indexItem As Common.ITableModel) Implements INodeContainer(Of ITableModel).InsertItemInModel
            If TypeOf DataModel Is Common.BulkAction Then
                Dim l = Me.DataModel.Cast(Of Common.BulkAction).Tables.EmptyIfNull.ToList()
                ' The item goes right after indexItem; for example, with indexItem at position 2
                ' it lands at 3. When indexItem is missing, IndexOf returns -1, so the item goes
                ' first.
                l.Insert(l.IndexOf(indexItem) + 1, item)
                Me.DataModel.Cast(Of Common.BulkAction).Tables = l
            End If
        End Sub

        Public Sub RemoveItemFromModel(item As Common.ITableModel) Implements INodeContainer(Of ITableModel).RemoveItemFromModel
            If TypeOf DataModel Is Common.BulkAction Then
                Me.DataModel.Cast(Of Common.BulkAction).Tables = Me.DataModel.Cast(Of Common.BulkAction).Tables.ExceptOne(item).ToList()
            End If
        End Sub

        Public Overrides Sub Actualizar()
            Me.Comandos = Me.DataModel.Commands(Me.Project, Me)
            Me.PopupItems = Nothing
            MyBase.Actualizar()
        End Sub

    End Class

End Namespace
