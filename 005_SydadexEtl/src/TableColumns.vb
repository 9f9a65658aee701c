' Defines the seven default columns of the tables grid: name, type, four file columns reached
' through the row's SydadexFile, and a catalogs column. Type and file size are given a width of
' 35, and rows are sorted by file path by default.
Imports ValmeZo
Imports Sydadex.Sql
Imports DevExpress.Data

Public Class TableColumns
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
        ' Here Type gets a width of 35, which the procedures and others grids do not set.
        Add(New GridColumnInfo(Common.Language.Literals.Type, NameOf(StatementInfo.Type)) With {.Width = 35})
        Add(New GridColumnInfo(Common.Language.Literals.File, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FilePath)}") With {.SortOrder = ColumnSortOrder.Ascending, .SortIndex = 0})
        Add(New GridColumnInfo(Common.Language.Literals.FileSizeBytesBetweenParentheses, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FileSize)}") With {.DisplayFormat = "N0", .Width = 35})
        Add(New GridColumnInfo(Common.Language.Literals.CreationDate, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FileCreationTime)}"))
        Add(New GridColumnInfo(Common.Language.Literals.LastModification, $"{NameOf(StatementInfo.SydadexFile)}.{NameOf(SydadexFile.FileLastWriteTime)}"))
        ' NameOf returns only "CatalogsWithReferenceCount", so this column binds on the row itself
        ' and shows a value only when the row has that member.
        Add(New GridColumnInfo(Common.Language.Literals.Catalogs, NameOf(TableOrViewStatementInfo.CatalogsWithReferenceCount)) With {.Width = 35})
    End Sub

End Class
