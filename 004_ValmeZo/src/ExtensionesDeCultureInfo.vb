' Extension methods on CultureInfo that resolve its language and lexicon, and restore accents on
' words through a per-culture map. AcentuarSiToca reads the map from DicPalabrasAcentuadas, which
' builds it once from the lexicon returned by Lemario and caches it.
Imports System.Globalization
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeCultureInfo
    ''' <summary>
    ''' Cache keyed by CultureInfo.Name, so es-ES and es-MX build separate maps; entries are never
    ''' removed or rebuilt.
    ''' </summary>
    Dim _DicPalabrasAcentuadas As New StringDictionary(Of StringDictionary(Of String))

    <Extension()> Public Function DicPalabrasAcentuadas(language As CultureInfo) As StringDictionary(Of String)
        Dim key = language.Name
        If Not _DicPalabrasAcentuadas.ContainsKey(key) Then
            Dim res As New StringDictionary(Of String)
            Dim lemario = language.Lemario
            For Each key2 In lemario
                Dim key3 = key2.SoloLetrasSinAcentos
                ' A key is kept only if it is not itself a lexicon word, and the first lexicon
                ' word that reduces to it wins. For example, if "canción" reduces to "cancion" and
                ' "cancion" is not in the lexicon, the map gets cancion -> canción.
                If Not lemario.Contains(key3) And Not res.ContainsKey(key3) Then
                    res.Add(key3, key2)
                End If
            Next
            _DicPalabrasAcentuadas.Add(key, res)
        End If
        Return _DicPalabrasAcentuadas(key)
    End Function


        <Extension()> Public Function Language(culture As CultureInfo) As Languages
            Return culture.TwoLetterISOLanguageName.ToEnum(Languages.Spanish)
        End Function

        <Extension()> Public Function Lemario(culture As CultureInfo) As HashSet(Of String)
            Return culture.Language.Lemario
        End Function

    <Extension()> Public Function AcentuarSiToca(language As CultureInfo, palabra As String) As String
        Dim dic = language.DicPalabrasAcentuadas
        ' The word is looked up exactly as given, so only an exact match on a key is replaced;
        ' null, empty or unknown words come back unchanged.
        If palabra.IsNullOrEmpty OrElse Not dic.ContainsKey(palabra) Then
            Return palabra
        End If
        Return dic(palabra)
    End Function

        <Extension()>
        Public Function NeutralCultureInfo(cultureInfo As CultureInfo) As CultureInfo
            If cultureInfo.IsNeutralCulture Then Return cultureInfo
            ' GetCultureInfo returns a cached read-only culture, so es-ES gives es.
            Return CultureInfo.GetCultureInfo(cultureInfo.TwoLetterISOLanguageName)
        End Function

    End Module
