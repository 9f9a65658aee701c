Namespace Global.Sydadex.Sql
''' <summary>
''' Builds a T from what its constructor receives (text, a statement...); the reader uses it when
''' the SDL text holds a value that T itself cannot be built from.
''' </summary>
Public Interface ITypeConverter(Of Out T)
    ReadOnly Property Convert As T
End Interface
End Namespace
