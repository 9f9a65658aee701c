' Converts a value to the text used when embedding it in Sydadex SQL. Nothing becomes serialized
' DBNull, business items use their name with guid, and expressions render with guids. Anything
' else falls back to SydadexSerialize.
Imports Sydadex.Sql

Public Module ExtensionesGenerales
    <Runtime.CompilerServices.Extension>
    Public Function ObjectToSqlFormat(value As Object) As String
        If value Is Nothing Then
            Return DBNull.Value.SydadexSerialize
        ElseIf TypeOf value Is ICommonBusinessItem Then
            Return DirectCast(value, ICommonBusinessItem).NameWithGuid
        ElseIf TypeOf value Is IExpression Then
            Return DirectCast(value, IExpression).SydadexSqlWithGuids
        ElseIf TypeOf value Is ISydadexConsulta Then
            Dim c = DirectCast(value, ISydadexConsulta)
            ' The query text is parsed against its own catalog so its references also render with
            ' guids.
            Return c.SydadexSql.ToExpression(c.Catalog).SydadexSqlWithGuids
        Else
            Return SydadexConvert.SydadexSerialize(value)
        End If
    End Function
End Module
