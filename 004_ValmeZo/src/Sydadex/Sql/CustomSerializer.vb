Namespace Global.Sydadex.Sql
''' <summary>
''' Writes and reads a T in a form of its own. The serializer that meets a T uses the subclass
''' built from it (New(item)) and writes Serialize; the reader builds the subclass from the value it
''' finds (a constructor taking it) and takes the T from IDeserializer.Deserialize or Item.
''' </summary>
Public MustInherit Class CustomSerializer(Of T)

    Private _Item As T

    Protected Sub New()
    End Sub

    Public Sub New(item As T)
        _Item = item
    End Sub

    <NoSerialize>
    Public Overridable Property Item As T
        Get
            Return _Item
        End Get
        Set(value As T)
            _Item = value
        End Set
    End Property

    ''' <summary>
    ''' By default, the item in the plain SDL form of its own type.
    ''' </summary>
    Public Overridable Function Serialize() As String
        Return SdlSerializer.SerializeValue(Item, GetType(T), False)
    End Function

End Class
End Namespace
