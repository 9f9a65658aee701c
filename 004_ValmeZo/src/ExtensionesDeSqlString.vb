' Converts a SqlString to statements by passing its string form to the string ToInstructions
' extension.
Imports Sydadex.Sql

Public Module ExtensionesDeSqlString
    <Runtime.CompilerServices.Extension>
    Public Function ToInstructions(code As SqlString) As IEnumerable(Of IStatement)
        Return code.ToString.ToInstructions
    End Function

End Module
