' Turns a special-folder value into a DirectoryInfo through its path, giving Nothing when the path
' lookup returns Nothing.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeEnviroment

    <Extension()>
    Public Function ToDirectoryInfo(specialDirectory As Environment.SpecialFolder) As IO.DirectoryInfo
        Return Environment.GetFolderPath(specialDirectory)?.ToDirectoryInfo
    End Function

End Module
