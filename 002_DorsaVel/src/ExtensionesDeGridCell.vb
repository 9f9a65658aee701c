' Maps a cell from either a flat grid or a tree list to its column; any other cell type throws
' NotImplementedException.
Imports ValmeZo
Imports Crono.Sql
Imports DevExpress.Xpf.Grid
Imports DevExpress.Xpf.Grid.TreeList
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeGridCell

    <Extension>
    Public Function GetColumn(cell As CellBase) As ColumnBase
        If TypeOf cell Is GridCell Then
            Return cell.Cast(Of GridCell).Column
        ElseIf TypeOf cell Is TreeListCell Then
            Return cell.Cast(Of TreeListCell).Column
        Else
            Throw New NotImplementedException
        End If
    End Function

End Module
