' Reads the "id" value from a server request's query string.
Imports System.Net.Http

Public Module ExtensionesDeServerRequests

    <Runtime.CompilerServices.Extension>
    Public Function RequestedId(req As ServerRequest) As String
        Return req.QueryString.GetElement("id")
    End Function

End Module
