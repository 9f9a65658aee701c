' Ranks HTTP methods for ordering (Get 1, Post 2, Put 3, Delete 4, anything else 5) and maps each
' one to a method-name prefix, with Post becoming Insert and Put becoming Update.
Imports Crono.Sql
Imports System.Runtime.CompilerServices
Imports System.Net.Http

Public Module ExtensionesDeHttpMethod
    <Extension>
    Public Function OrderPosition(method As HttpMethod) As Integer
        If method = HttpMethod.Get Then
            Return 1
        ElseIf method = HttpMethod.Post Then
            Return 2
        ElseIf method = HttpMethod.Put Then
            Return 3
        ElseIf method = HttpMethod.Delete Then
            Return 4
        Else
            Return 5
        End If
    End Function

#Region "Nombres de Función"

    <Extension>
    Public Function MethodNamePrefix(method As HttpMethod) As String

        If method = HttpMethod.Get Then
            Return "Get"
        ElseIf method = HttpMethod.Post Then
            Return "Insert"
        ElseIf method = HttpMethod.Put Then
            Return "Update"
        ElseIf method = HttpMethod.Delete Then
            Return "Delete"
        Else
            ' Methods such as Patch or Head fall through to this placeholder prefix.
            Return "Unknown"
        End If
    End Function

#End Region

End Module
