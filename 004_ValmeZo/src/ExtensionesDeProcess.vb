' Checks a process against the current one, either by Id or by main-module file path. Filename
' gives Nothing whenever reading MainModule throws.
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeProcess

    Private Function Filename(process As Process) As String
        Try
            Return process?.MainModule?.FileName
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    <Extension>
    Public Function IsCurrent(process As Process) As Boolean
        Return process.Id = System.Diagnostics.Process.GetCurrentProcess.Id
    End Function

    <Extension>
    Public Function IsSameFileAsCurrent(process As Process) As Boolean
        Return Filename(process).EsEquivalente(Filename(System.Diagnostics.Process.GetCurrentProcess))
    End Function

End Module
