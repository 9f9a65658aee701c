' Defines the five default columns of the implementations grid. Each file-related field is a
' dotted path through the row's SydadexFile. For example, the File column's field and Id are
' "SydadexFile.FilePath". The grid sorts rows by file path by default.
Imports ValmeZo
Imports Sydadex.Sql
Imports DevExpress.Data

Public Class ImplementationColumns
    Inherits GridColumnCollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(items As IEnumerable(Of GridColumnInfo))
        MyBase.New(items)
    End Sub

    Protected Overrides Sub AddDefaultColumns()
        Add(New GridColumnInfo(Common.Language.Literals.Name, NameOf(StatementInfo.Name)) With {
            .CellTemplate = Resources("StatementInfoNameCellTemplate")})
        ' A SortIndex of 0 with Ascending makes the file path the first sort key until saved
        ' settings override it.
        Add(New GridColumnInfo(Common.Language.Literals.File, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FilePath)}") With {.SortOrder = ColumnSortOrder.Ascending, .SortIndex = 0})
        ' A width of 35 keeps the size column narrow, and N0 shows the byte count as a whole
        ' number with separators.
        Add(New GridColumnInfo(Common.Language.Literals.FileSizeBytesBetweenParentheses, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FileSize)}") With {.DisplayFormat = "N0", .Width = 35})
        Add(New GridColumnInfo(Common.Language.Literals.CreationDate, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FileCreationTime)}"))
        Add(New GridColumnInfo(Common.Language.Literals.LastModification, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FileLastWriteTime)}"))
    End Sub
End Class
