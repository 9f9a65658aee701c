' Compares an identifier's full name with a string. A Nothing identifier never matches.
Imports Crono.Sql

Public Module ExtensionesDeIdentifier
    <Runtime.CompilerServices.Extension>
    Public Function EsIgualA(i As Sql.IIdentifier, nombre As String) As Boolean
        Return i IsNot Nothing AndAlso i.FullName.EsIgualA(nombre)
    End Function
End Module
