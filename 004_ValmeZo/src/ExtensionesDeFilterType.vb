' Maps a FilterType to the SQL keyword that starts that kind of filter: None gives an empty
' string, and any value not listed throws.
Imports Crono.Sql
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeFilterType
    <Extension>
    Public Function SydadexSql(ft As FilterType) As String
        Select Case ft
            Case FilterType.None
                Return String.Empty
            Case FilterType.Where
                Return "WHERE"
            Case FilterType.FilterBy
                Return "FILTER"
            Case FilterType.CaseWhen
                Return "CASE"
            Case Else
                Throw New NotImplementedException
        End Select
    End Function
End Module
