Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A name of a database object (a workflow's table or procedure...) written as its text,
    ''' 'dwh.DimDates', and read from that text.
    ''' </summary>
    Public Class IdentifierSerializer
        Inherits CustomSerializer(Of IIdentifier)
        Implements IDeserializer

        Public Sub New(item As IIdentifier)
            MyBase.New(item)
        End Sub

        Public Sub New(text As String)
            MyBase.New(Identifier.Parse(text))
        End Sub

        Public Overrides Function Serialize() As String
            Return Item.FullName.SydadexSerialize
        End Function

        Public Function Deserialize() As Object Implements IDeserializer.Deserialize
            Return Item
        End Function
    End Class
End Namespace
