Namespace Global.Sydadex.Sql
''' <summary>
''' An object written as another value (a file location as its FileInfo): SerializeAs gives that
''' value; the reader builds the object again through its constructor taking it.
''' </summary>
Public Interface ICustomSerialize
    Function SerializeAs() As Object
End Interface
End Namespace
