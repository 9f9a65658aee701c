' Extension helpers for the Languages enum: they map a member to its culture code and CultureInfo,
' resolve the machine's installed UI language, check for a UI-translation attribute, and load the
' word list kept in resources for Catalan and Spanish.
Imports Sydadex.Sql
Imports System.Runtime.CompilerServices
Imports System.Globalization
Imports System.Collections.Immutable
Public Module ExtensionesDeLanguages

    <Extension()> Public Function IsDefaultLanguage(lang As ValmeZo.Languages) As Boolean
        Return lang = Languages.SystemLanguage
    End Function

    <Extension()> Public Function ConcreteSystemLanguage(lang As ValmeZo.Languages) As ValmeZo.Languages
        ' The result comes only from the installed UI culture's two-letter code; SystemLanguage is
        ' passed to ToEnum as the default.
        Return CultureInfo.InstalledUICulture.TwoLetterISOLanguageName.ToEnum(Of Languages)(Languages.SystemLanguage)
    End Function

    <Extension()> Public Function ToCultureInfo(lang As ValmeZo.Languages) As CultureInfo
        Return CultureInfo.GetCultureInfo(lang.CodeAttribute)
    End Function

    <Extension()> Public Function TwoLetterISOLanguageName(lang As ValmeZo.Languages) As String
        Return lang.CodeAttribute
    End Function
    <Extension()>
    Public Function Lemario(ByVal language As ValmeZo.Languages) As HashSet(Of String)
        Dim palabrasLemario As New HashSet(Of String)
        Dim lema As String = Nothing
        If language = Languages.Catalan Then
            lema = CommonResources.LemarioCA
        ElseIf language = Languages.Spanish Then
            lema = CommonResources.LemarioES
        End If
        If lema IsNot Nothing Then
            For Each palabra In lema.Lineas
                ' A repeated line is added once.
                If Not palabrasLemario.Contains(palabra) Then
                    palabrasLemario.Add(palabra)
                End If
            Next

        End If
        Return palabrasLemario
    End Function
    <Extension()> Public Function IsUITranslationAvailable(lang As ValmeZo.Languages) As Boolean
        Return lang.GetEnumAttribute(Of UITranslationAvailableAttribute) IsNot Nothing
    End Function

End Module
