' Opens a stream on a WPF application resource addressed by an absolute URI.
Imports System.IO
Imports System.Windows

Public Module ExtensionesDeUriResource

    Public Function GetResourceStream(absoluteUri As Uri) As Stream
        Return Application.GetResourceStream(absoluteUri).Stream
    End Function

End Module
