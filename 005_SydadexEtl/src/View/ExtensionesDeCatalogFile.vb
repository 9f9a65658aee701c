' Builds a catalog file's commands: first every command of its underlying file for the given view
' and project, then one show-error command.
Imports ValmeZo
Imports ValmeZo.Language

Namespace View

Module ExtensionesDeCatalogFile
    <Runtime.CompilerServices.Extension()>
    Iterator Function Commands(catFile As CatalogFile, codeView As CodeView,
                                p As Proyecto) As IEnumerable(Of Wpf.Comando)

        Dim fi = catFile?.File

        For Each cmd In fi.Commands(codeView, p)
            Yield cmd
        Next

        ' Always yielded last; its check is true only when a deserialization exception was
        ' recorded for the file.
        Yield New Wpf.Comando(Literals.ShowError,
                              Sub() UserInteraction.Box(catFile.DeserializationException),
                              Function() catFile.DeserializationException IsNot Nothing) With {
            .BindVisibility = True,
            .Icono = Wpf.Recursos.
                BitmapImage("/Resources/img/16x16/error.png")}
    End Function

End Module

End Namespace
