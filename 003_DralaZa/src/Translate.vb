Imports ValmeZo
Imports Sydadex.Sql

Imports Google.Cloud.Translation.V2
Imports Google.Apis.Services
Imports Google.Apis.Translate.v2

''' <summary>
''' Represent a class with static translation
''' </summary>
Public Class Translate
    Implements IStatic, ITranslate
    ''' <summary>
    ''' The key passed to every translation request made through the shared client.
    ''' </summary>
    Private Const ApiKeySydadexGoogleTranslate As String = "YOUR_GOOGLE_TRANSLATE_API_KEY"

    ''' <summary>
    ''' Built once when the class is first used; every translation call shares this client.
    ''' </summary>
    Private Shared _Client As TranslationClient = TranslationClient(ApiKeySydadexGoogleTranslate)

    ''' <summary>
    ''' Gets the link with Google Translator
    ''' </summary>
    Public Shared ReadOnly Property Client As TranslationClient
        Get
            Return _Client
        End Get
    End Property

    Private Shared Function TranslationClient(apiKey As Object) As TranslationClient
        Dim baseClientServiceIniatializer = New BaseClientService.Initializer With {
                    .ApplicationName = "Sydadex Translate",
                    .ApiKey = apiKey}

        Dim service = New TranslateService(baseClientServiceIniatializer)
        Return New Google.Cloud.Translation.V2.TranslationClientImpl(service)
    End Function

    ''' <summary>
    ''' Restores a capital first letter when the source text had one, then replaces translated brand
    ''' names with Sydadex.
    ''' </summary>
    Private Function TranslateText(text As String, targetLanguage As Common.Languages, sourceLanguage As Common.Languages) As String Implements ITranslate.TranslateText
        Dim response As TranslationResult = Translate.Client.TranslateText(text, targetLanguage.CodeAttribute, sourceLanguage.CodeAttribute)
        Dim translated = response.TranslatedText

        If text.IsFirstLetterCapitalized Then
            translated = translated.CapitalizeFirstLetter
        End If

        ' String.Replace is case-sensitive, so lowercase forms such as "chrono" are left as they
        ' are.
        If translated.Contains("Chrono") Then
            translated = translated.Replace("Chrono", "Sydadex")

        End If

        If translated.Contains("Cronos") Then
            translated = translated.Replace("Cronos", "Sydadex")

        End If

        ' This must run before the bare "Cronoanalyse" rule, or the article stays and gives "die
        ' Sydadex Analysis".
        If translated.Contains("die Cronoanalyse") Then
            translated = translated.Replace("die Cronoanalyse", "Sydadex Analysis")

        End If

        If translated.Contains("Cronoanalyse") Then
            translated = translated.Replace("Cronoanalyse", "Sydadex Analysis")
        End If

        ' Runs after the earlier replacements so that "SQL Chrono" or "SQL Cronos", now "SQL
        ' Sydadex", is reordered too.
        If translated.Contains("SQL Sydadex") Then
            translated = translated.Replace("SQL Sydadex", "Sydadex SQL")
        End If

        If translated.Contains("Sydadex-Analyse") Then
            translated = translated.Replace("Sydadex-Analyse", "Sydadex Analysis")
        End If

        Return translated

    End Function


    ''' <summary>
    ''' Runs the blocking translation on a thread-pool thread so callers can await it.
    ''' </summary>
    Public Shared Async Function TranslateTextAsync(text As String, targetLanguage As Common.Languages, sourceLanguage As Common.Languages) As Task(Of String)
        Return Await Task.Run(Function() Common.Statics.Translate.TranslateText(text, targetLanguage, sourceLanguage))

    End Function

End Class
