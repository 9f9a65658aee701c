' DevExpress table view for query results that creates a GridViewHelperForQueries as its helper
' and delegates query-specific behaviour to it. Header clicks, group moves, row double clicks, the
' column-selection state and the empty drop target all come from that helper. Each delegating
' member casts the stored helper, so CreateHelper must keep returning a GridViewHelperForQueries.
Imports DevExpress.Xpf.Grid
Imports Crono.Sql
Imports DorsaVel.Controls

Namespace Reports
    Public Class TableViewExtendido
        Inherits CronoTableView
        Implements ITableViewForQueries

        Public ReadOnly Property IsSelectingColumns As Boolean Implements ITableViewForQueries.IsSelectingColumns
            Get
                Return _GridViewHelperBase.Cast(Of GridViewHelperForQueries).IsSelectingColumns
            End Get
        End Property
        Protected Overrides Function CreateHelper() As GridViewHelperBase
            Return New GridViewHelperForQueries(Me)
        End Function
        Protected Overrides Sub OnColumnHeaderClick(column As ColumnBase, isShift As Boolean, isCtrl As Boolean)
            _GridViewHelperBase.Cast(Of GridViewHelperForQueries)().OnColumnHeaderClick(column, isShift, isCtrl)
            ' Or and OrElse share precedence and are evaluated left to right, so base handling is
            ' skipped only when exactly one sort exists, Ctrl is held and the column is already
            ' sorted; Ctrl-clicking the single sorted column therefore leaves the sort unchanged.
            If SortInfo.Count <> 1 Or Not isCtrl OrElse Not column.IsSorted Then
                MyBase.OnColumnHeaderClick(column, isShift, isCtrl)
            End If
        End Sub
        ''' <summary>
        ''' The base moves the column first, then the helper processes the group move;
        ''' mergeGroupPosition is not passed to the helper.
        ''' </summary>
        Protected Overrides Sub HandleGroupMoveAction(source As ColumnBase, newVisibleIndex As Integer, moveFrom As HeaderPresenterType, moveTo As HeaderPresenterType, Optional mergeGroupPosition As MergeGroupPosition = 0)
            MyBase.HandleGroupMoveAction(source, newVisibleIndex, moveFrom, moveTo, mergeGroupPosition)
            _GridViewHelperBase.Cast(Of GridViewHelperForQueries).HandleGroupMoveAction(source, newVisibleIndex, moveFrom, moveTo)
        End Sub
        Private Sub OnRowDoubleClick(sender As Object, e As DevExpress.Xpf.Grid.RowDoubleClickEventArgs) Handles Me.RowDoubleClick
            _GridViewHelperBase.Cast(Of GridViewHelperForQueries).OnRowDoubleClick(sender, e)
        End Sub
        Protected Overrides Function CreateEmptyDropTarget() As DevExpress.Xpf.Core.IDropTarget
            Return _GridViewHelperBase.Cast(Of GridViewHelperForQueries).CreateEmptyDropTarget()
        End Function
    End Class
End Namespace
