Imports System.Windows
Imports System.Windows.Media
Imports System.Xaml

Public Module ExtensionesDeImageSourceResource

    ''' <summary>
    ''' Devuelve un Uri si el ImageSource pasado está definido en un resource. Si no, devolverá NULL
    ''' </summary>
    Public Function AbsoluteUri(imageSource As ImageSource) As Uri
        Dim uriString = imageSource.ToString
        Try
            ' Only a well-formed absolute URI string is accepted; any other ToString result, or a
            ' parse failure, gives Nothing.
            If Uri.IsWellFormedUriString(uriString, UriKind.Absolute) Then Return New Uri(uriString, UriKind.Absolute)

            Return Nothing
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

End Module
