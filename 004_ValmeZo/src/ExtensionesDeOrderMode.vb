' Maps an OrderMode to its SQL keyword, ASC or DESC; any other value gives an empty string.
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeOrderMode
    <Extension>
    Public Function SydadexSql(order As OrderMode) As String
        Select Case order
            Case OrderMode.Asc
                Return "ASC"
            Case OrderMode.Desc
                Return "DESC"
            Case Else
                Return String.Empty
        End Select
    End Function
End Module
