Namespace Global.Sydadex.Sql
    Public Module ExtensionesDeCatalog

        ''' <summary>
        ''' The extension of a catalog file (FileExtensions.metadata), with its dot.
        ''' </summary>
        Public ReadOnly Property DefaultCatalogExtension As String = "." & NameOf(ValmeZo.FileExtensions.metadata)

    End Module
End Namespace
