Namespace Global.Sydadex.Sql
''' <summary>
''' A serializer read from SDL that gives the object it stands for.
''' </summary>
Public Interface IDeserializer
    Function Deserialize() As Object
End Interface
End Namespace
