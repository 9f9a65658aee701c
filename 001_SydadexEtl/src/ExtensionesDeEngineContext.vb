' Applies a set of Sql.Replacement entries to a string through the string Replace overload that
' takes them.
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Public Module ExtensionesDeEngineContext
    <Runtime.CompilerServices.Extension>
    Public Function ApplyReplacements(cadena As String, replacements As IEnumerable(Of Sql.Replacement)) As String
        Return cadena.Replace(replacements)
    End Function


End Module
