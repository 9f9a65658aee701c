Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Named values that become a JSON object in an answer (a key set to Nothing is left out, see
    ''' ExtensionesDeDictionary.Set).
    ''' </summary>
    Public Class Dictionary
        Inherits StringDictionary(Of Object)
    End Class

End Namespace
