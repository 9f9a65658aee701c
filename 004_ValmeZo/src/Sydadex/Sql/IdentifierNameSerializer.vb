Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' An Identifier written as its name text, as IdentifierSerializer writes an IIdentifier (the
    ''' writer looks for the serializer of the value's own class).
    ''' </summary>
    Public Class IdentifierNameSerializer
        Inherits CustomSerializer(Of Identifier)
        Implements IDeserializer

        Public Sub New(item As Identifier)
            MyBase.New(item)
        End Sub

        Public Sub New(text As String)
            MyBase.New(Identifier.Parse(text))
        End Sub

        Public Overrides Function Serialize() As String
            Return New IdentifierSerializer(Item).Serialize
        End Function

        Public Function Deserialize() As Object Implements IDeserializer.Deserialize
            Return Item
        End Function
    End Class
End Namespace
