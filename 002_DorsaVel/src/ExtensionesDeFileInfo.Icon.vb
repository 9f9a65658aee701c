Imports System.IO
Imports System.Runtime.CompilerServices
Imports System.Windows.Media

Partial Public Module ExtensionesDeFileInfo

    ''' <summary>
    ''' The file's icon under its old name: the same image as ToImageSource.
    ''' </summary>
    <Extension()>
    Public Function Icono(file As FileInfo) As ImageSource
        Return file.ToImageSource()
    End Function

End Module
