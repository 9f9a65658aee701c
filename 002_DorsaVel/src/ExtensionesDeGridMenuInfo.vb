Imports DevExpress.Xpf.Grid
Imports System.Runtime.CompilerServices
Imports DevExpress.Data

Public Module ExtensionesDeGridMenuInfo

    ''' <summary>
    ''' Obtiene el DataRowView de la fila que generó el menú de la grilla.
    ''' </summary>
    ''' <param name="menu">GridMenuInfo de la grilla.</param>
    <Extension>
    Public Function DataRowView(menu As GridMenuInfo) As DataRowView
        ' Expects a GridCellMenuInfo, that is, a menu opened on a data cell.
        Return DirectCast(TryCast(menu, GridCellMenuInfo).Row.Row, DataRowView)
    End Function

    ''' <summary>
    ''' Obtiene el RowHandle de la fila que generó el menú de la grilla.
    ''' </summary>
    ''' <param name="menu">GridMenuInfo de la grilla.</param>
    <Extension>
    Public Function RowHandle(menu As GridMenuInfo) As Integer
        ' Reads the row handle of the cell that opened the menu.
        Return TryCast(menu, GridCellMenuInfo).Row.RowHandle.Value
    End Function
End Module
