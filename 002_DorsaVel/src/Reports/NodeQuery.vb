' Tree node for a whole query that shows the query name, editable in place, and lists its columns
' as NodeColumn children. Tree edits are mapped onto the query's column collection. Dropped
' business objects become columns, filter predicates or both. The node refreshes itself whenever
' the query raises its update request event.
Namespace Reports
    Public Class NodeQuery
        Inherits Nodo
        Implements INodeContainer(Of QueryColumn)
        Implements INodeContainerCustomChooseItemOf(Of QueryColumn, CommonBusinessItem)
        Implements INodeContainerCustomChooseItemOf(Of QueryColumn, ObjetoFiltrado)

#Region " Propiedades "

        ''' <summary>
        ''' WithEvents is needed for the Handles clause below to subscribe to this query.
        ''' </summary>
        Public WithEvents Query As Common.Query

#End Region

        Public Sub New(q As Common.Query)
            AllowEdit = True
            UpdateTextSource = Sub(newName) q.Name = newName
            AllowDrop = True

            Texto = q.Name
            Icono = Recursos.BitmapImage("/Resources/img/16x16/folder.png")
            AutoExpandir = True
            ' Assigning the WithEvents field is what attaches OnQueryNeedUpdate to this query's
            ' event.
            Query = q
            ObtenedorHijos = Function() q.Columns
            ConstructorNodos = Function(col) New NodeColumn(col)
        End Sub

        Protected Overridable Sub OnQueryNeedUpdate() Handles Query.RequestUpdateEvent
            Actualizar()
        End Sub

#Region " Implementación de INodeContainer "
        Public Sub AddItemInModel(item As Common.QueryColumn) Implements INodeContainer(Of Common.QueryColumn).AddItemInModel
            Query.Columns.AddColumna(item)
        End Sub
        Public Sub InsertItemInModel(item As Common.QueryColumn, indexItem As Common.QueryColumn) Implements INodeContainer(Of Common.QueryColumn).InsertItemInModel
            ' The column collection takes the reference column first and the new column second.
            Query.Columns.InsertColumna(indexItem, item)
        End Sub
        Public Sub RemoveItemFromModel(item As Common.QueryColumn) Implements INodeContainer(Of Common.QueryColumn).RemoveItemFromModel
            Query.Columns.Remove(item)
        End Sub

        Public Function ChooseItem(obj As CommonBusinessItem) As QueryColumn Implements INodeContainerCustomChooseItemOf(Of QueryColumn, CommonBusinessItem).ChooseItem
            ' An object that counts as a filter only becomes a predicate, and Nothing is returned
            ' instead of a column.
            If (obj.EsFiltro()) Then
                Query.Predicates.Predicados.AddPredicate(Common.Predicate.CreatePredicate(obj))
                Return Nothing
            Else
                Return Query.Columns.NewColumn(obj)
            End If
        End Function
        Public Function ChooseItem(obj As ObjetoFiltrado) As QueryColumn Implements INodeContainerCustomChooseItemOf(Of Common.QueryColumn, ObjetoFiltrado).ChooseItem
            ' A filtered object adds its predicate and also a column for the object it wraps.
            Query.Predicates.Predicados.AddPredicate(Common.Predicate.CreatePredicate(obj))
            Return Query.Columns.NewColumn(obj.Objeto)
        End Function
#End Region

    End Class
End Namespace
