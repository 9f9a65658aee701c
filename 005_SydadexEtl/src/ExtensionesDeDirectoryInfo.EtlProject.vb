Imports System.IO
Imports System.Runtime.CompilerServices

Partial Friend Module ExtensionesDeDirectoryInfo

    ''' <summary>
    ''' The project file of the ETL project in this folder (it need not exist yet).
    ''' </summary>
    <Extension>
    Public Function EtlProjectFile(dir As DirectoryInfo) As FileInfo
        Return Proyecto.ArchivoProyectoDe(dir)
    End Function

    ''' <summary>
    ''' True when the folder holds an ETL project (its project file exists).
    ''' </summary>
    <Extension>
    Public Function IsEtlProjectDirectory(dir As DirectoryInfo) As Boolean
        Return Proyecto.ExisteProyectoEn(dir)
    End Function

End Module
