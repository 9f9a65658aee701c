' Defines the four default columns of the jobs grid. The fields are FileInfo property names, so
' the grid binds them on each row as a file. No column is sorted by default.
Imports DevExpress.Data

Public Class JobColumns
    Inherits GridColumnCollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(items As IEnumerable(Of GridColumnInfo))
        MyBase.New(items)
    End Sub
    Protected Overrides Sub AddDefaultColumns()
        ' NameOf(IO.FileInfo) gives the field "FileInfo", and the FileJobTemplate resource renders
        ' this cell.
        Add(New GridColumnInfo(Common.Language.Literals.File, NameOf(IO.FileInfo)) With {
            .CellTemplate = Resources("FileJobTemplate")})
        Add(New GridColumnInfo(Common.Language.Literals.FileSizeBytesBetweenParentheses, NameOf(IO.FileInfo.Length)) With {.DisplayFormat = "N0", .Width = 35})
        Add(New GridColumnInfo(Common.Language.Literals.CreationDate, NameOf(IO.FileInfo.CreationTime)))
        Add(New GridColumnInfo(Common.Language.Literals.LastModification, NameOf(IO.FileInfo.LastWriteTime)))
    End Sub
End Class
