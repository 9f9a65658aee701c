' Builds the five default columns of the files grid. The first four fields come from NameOf on
' SydadexFile, so each field is the bare member name with no path prefix.
Imports DevExpress.Data

''' <summary>
''' Columns of the files grid. Fields bind directly to Proyecto.AStatementInfo members, not
''' through SydadexFile.
''' </summary>
Public Class FileColumns
    Inherits GridColumnCollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(items As IEnumerable(Of GridColumnInfo))
        MyBase.New(items)
    End Sub

    Protected Overrides Sub AddDefaultColumns()
        ' NameOf returns only "FilePath", so the grid binds that member on the row object itself.
        Add(New GridColumnInfo(Common.Language.Literals.File, NameOf(SydadexFile.FilePath)) With {
            .CellTemplate = Resources("SydadexFileNameCellTemplate")})
        ' The format N0 shows whole numbers with group separators and no decimals, for example
        ' 1234567 as "1,234,567" in a culture that uses commas.
        Add(New GridColumnInfo(Common.Language.Literals.FileSizeBytesBetweenParentheses, NameOf(SydadexFile.FileSize)) With {.DisplayFormat = "N0", .Width = 35})
        Add(New GridColumnInfo(Common.Language.Literals.CreationDate, NameOf(SydadexFile.FileCreationTime)))
        Add(New GridColumnInfo(Common.Language.Literals.LastModification, NameOf(SydadexFile.FileLastWriteTime)))
        ' This field is a plain string, so the compiler does not check it against any member.
        Add(New GridColumnInfo(Common.Language.Literals.HasErrors, "HasErrors"))
    End Sub

End Class
