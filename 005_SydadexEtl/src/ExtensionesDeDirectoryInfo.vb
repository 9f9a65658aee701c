' Yields two folder commands, one copying the full path to the clipboard and one opening the
' folder's location, enabled only while dir is not Nothing.
Imports System.IO
Imports ValmeZo
Imports DorsaVel

Friend Module ExtensionesDeDirectoryInfo

    ''' <summary>
    ''' Accede a los comandos que sirven para gestionar un directorio
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Iterator Function Commands(ByVal dir As DirectoryInfo, p As Proyecto) As IEnumerable(Of Comando)
        Yield New Comando(Language.Literals.CopyFolderPath,
                          Sub() SystemClipboard.Copy(dir.FullName),
                          Function() dir IsNot Nothing)
        ' The Nothing item sits between the two commands.
        Yield Nothing
        Yield New Comando(Language.Literals.OpenLocation,
                          Sub() dir.OpenInExplorer,
                          Function() dir IsNot Nothing)
    End Function

End Module
