''' <summary>
''' Finds the translation for a language, replaces it in place or appends it, and checks whether it
''' is up to date. AddOrUpdate inserts the new entry at the old entry's index before removing the
''' old one, so the list order is kept. A manual translation always counts as correct, while an
''' automatic one counts only when its hash matches.
''' </summary>
Public Module ExtensionesDeTranslation

    <Runtime.CompilerServices.Extension>
    Public Function GetTranslationIn(translations As IEnumerable(Of ITranslation), lang As Languages) As ITranslation
        If translations Is Nothing Then Return Nothing

        Return translations.FirstOrDefault(Function(t) t.Language = lang)
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Sub AddOrUpdate(translations As List(Of ITranslation), translate As ITranslation)
        Dim other = translations.GetTranslationIn(translate.Language)
        If other Is Nothing Then
            translations.Add(translate)
        Else
            translations.Insert(translations.IndexOf(other), translate)
            translations.Remove(other)
        End If
    End Sub

    <Runtime.CompilerServices.Extension>
    Public Function IsCorrectlyTranslated(translation As ITranslation, hash As String) As Boolean
        If translation Is Nothing Then Return False
        If Not translation.Automatic Then Return True

        Return translation.Hash = hash
    End Function
    
End Module
