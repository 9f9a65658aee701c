' Treats a status code as success when its number is between 200 and 299.
Imports System.Runtime.CompilerServices
Imports System.Net

Public Module ExtensionesDeHttpStatusCode
    ''' <returns>Si <paramref name="status"/> está en 200s</returns>
    <Extension>
    Public Function IsSuccessStatusCode(status As HttpStatusCode) As Boolean
        Return CType(status, Integer).IsBetween(200, 299)
    End Function
End Module
