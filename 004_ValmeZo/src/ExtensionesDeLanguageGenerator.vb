Imports System.Runtime.CompilerServices

''' <summary>
''' Text helpers of the client code generators.
''' </summary>
Public Module ExtensionesDeLanguageGenerator

    ''' <summary>
    ''' A line of the generated database class (SqlDatabase) indented one level, so that each
    ''' call nests the line once more inside the class: "End Sub" gives "    End Sub".
    ''' </summary>
    <Extension>
    Public Function SqlFormato(line As String) As String
        If line Is Nothing Then Return Nothing
        Return "    " & line
    End Function

End Module
