Imports Sydadex.Sql

Public Class SydadexExpressionSerialier
    Inherits CustomSerializer(Of SydadexExpression) 'caso de GetGeoDataSerie.Value
    Implements IDeserializer 'Caso de Layer.Set ByValue(GeoDataSerie)

    Sub New(item As SydadexExpression)
        MyBase.New(item)
    End Sub

    Sub New(item As IExpression)
        MyBase.New(New SydadexExpression(item))
    End Sub

    Sub New(item As Object)
        MyBase.New(New SydadexExpression(item))
    End Sub

    ''' <summary>
    ''' Returns the wrapped expression as is.
    ''' </summary>
    Function Deserialize() As Object Implements IDeserializer.Deserialize
        Return Item
    End Function

    Public Overrides Function Serialize() As String
        ' The text is the item converted to SydadexSql, then to an expression, then serialized
        ' from that expression form.
        Return Item.SydadexSql().ToExpression().SydadexSerialize()
    End Function

End Class
