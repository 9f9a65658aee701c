' Extracts the zip archive in Source to Target, after logging and checking that Source exists and
' has a zip extension.
Imports Sydadex.Sql

''' <summary>
''' Decomprime el archivo
''' </summary>
<SDL("UNZIP TO")>
Public Class UnzipToAction
    Inherits EngineAction

    Public Property Source As IO.FileInfo
    Public Property Target As IO.FileSystemInfo

    Public Overrides Sub Invoke(engine As EngineContext)

        Logger.WriteLine(Language.Literals.Decompressing)

        ExtensionesDeFileInfo.VerifyExistence(Source)
        If Not ExtensionesDeFileInfo.IsZip(Source) Then Throw New SydadexException(Language.Literals.TheFileMustHaveZipExtension)
        If Target Is Nothing Then Throw New SydadexException(Language.Literals.ItIsNeededSpecifyWhereUnzip)
        ' A file target is deleted if present and then filled by ExtractFromZip from Source. Any
        ' other target is cast to DirectoryInfo, and the archive is unzipped into it.
        If TypeOf Target Is IO.FileInfo Then
            Dim file = CType(Target, IO.FileInfo)
            file.DeleteIfExists()
            file.ExtractFromZip(Source)
        Else
            Dim Directory = CType(Target, IO.DirectoryInfo)
            Source.UnzipInto(Directory)
        End If
    End Sub

End Class
