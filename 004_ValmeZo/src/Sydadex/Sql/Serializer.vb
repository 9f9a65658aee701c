Namespace Global.Sydadex.Sql
''' <summary>
''' A serializer that is itself an SDL class (it carries SDL and exposes the properties to write,
''' taken from and given to Item): a T is written as this class, and read back through it.
''' </summary>
Public MustInherit Class Serializer(Of T)
    Inherits CustomSerializer(Of T)
    Implements IDeserializer

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(item As T)
        MyBase.New(item)
    End Sub

    ''' <summary>
    ''' The SDL keyword of the serializer class.
    ''' </summary>
    <NoSerialize>
    Public ReadOnly Property Name As String
        Get
            Return Me.GetType.SdlName
        End Get
    End Property

    Public Overrides Function Serialize() As String
        Return SdlSerializer.SerializeValue(Me, Me.GetType, False)
    End Function

    Public Function Deserialize() As Object Implements IDeserializer.Deserialize
        Return Item
    End Function

End Class
End Namespace
