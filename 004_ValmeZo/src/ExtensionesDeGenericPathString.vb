Imports System.Runtime.CompilerServices

Public Module ExtensionesDeGenericPathString

    ''' <summary>
    ''' The directory as the base path of relative paths read from its files.
    ''' </summary>
    <Extension>
    Public Function ToGenericPathString(dir As IO.DirectoryInfo) As GenericPathString
        Return If(dir Is Nothing, Nothing, New GenericPathString(dir))
    End Function

End Module
