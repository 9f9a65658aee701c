Imports System.IO
Imports Sydadex.Sql
Imports ValmeZo.Language

<SDL("ZIP TO")>
Public Class ZipToAction
    Inherits EngineAction

    Public Property Source As FileInfo
    Public Property Target As FileInfo
    Public Overrides Sub Invoke(engine As EngineContext)

        Logger.WriteLine(String.Format(Literals.CompressingParameter, Source.Name))
        ExtensionesDeFileInfo.VerifyExistence(Source)

        ' The extension check runs first, so a target that is no zip is neither deleted nor
        ' given a folder.
        If Not ExtensionesDeFileInfo.IsZip(Me.Target) Then Throw New SydadexException(Literals.TheFileMustHaveZipExtension)
        Me.Target.DeleteIfExists()
        Me.Target.Directory.CreateIfNotExists()

        ' The archive holds only the single Source file.
        ExtensionesDeFileInfo.CreateZipArchive(Me.Target, {Source})
    End Sub

End Class
