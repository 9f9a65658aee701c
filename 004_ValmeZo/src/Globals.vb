Imports System.Net
Imports Sydadex.Sql

''' <summary>
''' Settings of the whole process that the configuration applies when it is loaded or saved.
''' </summary>
Public MustInherit Class Globals
    Implements IStatic

    ''' <summary>
    ''' The credentials to send to each host (by host name, ignoring case), from the environment of
    ''' the common configuration; Nothing when there are none. The HTTP helpers of ExtensionesDeUri
    ''' use them.
    ''' </summary>
    Public Shared Property CredentialsProvider As StringDictionary(Of NetworkCredential)

    ''' <summary>
    ''' The credentials for the host of the address, or Nothing.
    ''' </summary>
    Public Shared Function CredentialsFor(uri As Uri) As NetworkCredential
        Dim provider = CredentialsProvider
        If provider Is Nothing OrElse uri Is Nothing OrElse Not uri.IsAbsoluteUri Then Return Nothing
        Dim credential As NetworkCredential = Nothing
        Return If(provider.TryGetValue(uri.Host, credential), credential, Nothing)
    End Function

End Class
