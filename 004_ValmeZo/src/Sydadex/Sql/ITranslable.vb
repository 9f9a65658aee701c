Imports ValmeZo

Namespace Global.Sydadex.Sql
    Public Interface ITranslable
        ''' <summary>
        ''' Translations is a settable List, so it can be replaced or edited in place.
        ''' </summary>
        Property Translations As List(Of ITranslation)
    End Interface
End Namespace
