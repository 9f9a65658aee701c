Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' An object written in SDL whose type is only known when it is read: Value holds the object
    ''' built from it.
    ''' </summary>
    Public Interface IGenericObject
        ReadOnly Property Value As Object
    End Interface
End Namespace
