' Defines the default grid columns for listing catalog files: one cell drawn by a resource
' template and three columns bound to the file's size, creation time and last write time.
Imports ValmeZo.Language

Public Class MetadataColumns
    Inherits GridColumnCollectionBase

    Public Sub New()
        MyBase.New()
    End Sub


    Public Sub New(items As IEnumerable(Of GridColumnInfo))
        MyBase.New(items)
    End Sub


    Protected Overrides Sub AddDefaultColumns()
        Add(New GridColumnInfo(Literals.File, Nothing) With {.CellTemplate = Resources("FileMetadataTemplate")})
        ' The path is built from member names and resolves to File.Length; N0 shows the byte count
        ' with group separators and no decimals.
        Add(New GridColumnInfo(Literals.FileSizeBytesBetweenParentheses, $"{NameOf(CatalogFile.File)}.{NameOf(IO.FileInfo.Length)}") With {.DisplayFormat = "N0", .Width = 35})
        Add(New GridColumnInfo(Literals.CreationDate, $"{NameOf(CatalogFile.File)}.{NameOf(IO.FileInfo.CreationTime)}"))
        Add(New GridColumnInfo(Literals.LastModification, $"{NameOf(CatalogFile.File)}.{NameOf(IO.FileInfo.LastWriteTime)}"))
    End Sub

End Class
