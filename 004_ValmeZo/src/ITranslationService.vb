''' <summary>
''' Translates text between languages. A stored translation records the language, the translated
''' text, an automatic flag, a hash and a date.
''' </summary>
Public Interface ITranslate
    Function TranslateText(text As String, targetLanguage As Languages, sourceLanguage As Languages) As String
End Interface

<Sql.SDL("TRANSLATION")>
Public Interface ITranslation
    Property Language As Languages
    Property Translate As String
    Property Automatic As Boolean
    Property Hash As String
    Property [Date] As Date
End Interface
