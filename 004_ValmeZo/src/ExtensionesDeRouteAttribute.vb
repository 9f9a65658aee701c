' Matches URL paths against route templates and pulls out their variable segments. Template parts
' are cached per template string in a module-wide dictionary, so every call reuses one split.
' GetDictionary is the core match; IsMatch and GetRouteValues build on it, and Precedence ranks
' templates by their leading literal parts.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql
Imports Microsoft.AspNetCore.Mvc
Imports Microsoft.AspNetCore.Routing

Public Module ExtensionesDeRouteAttribute

    ''' <summary>
    ''' Shared by all calls for the life of the process, keyed by template text.
    ''' </summary>
    Private DicParts As New StringDictionary(Of List(Of String))

    <Extension()> Public Function Parts(route As RouteAttribute) As List(Of String)
        Return DicParts.GetOrAdd(route.Template, Function() route.Template.GetUrlParts)
    End Function

    <Extension()> Public Function IsMatch(route As RouteAttribute,
                                          path As String) As Boolean
        Return route.GetDictionary(path) IsNot Nothing
    End Function

    <Extension()> Public Function GetDictionary(route As RouteAttribute,
                                                path As String) As StringDictionary(Of String)

        Dim thisParts As List(Of String) = route.Parts
        Dim urlParts As List(Of String) = path.GetUrlParts
        Dim dicVariables As New StringDictionary(Of String)
        ' Different part counts never match. Example: template parts api, {id}, items against path
        ' parts api, 5, items give id mapped to 5.
        If Not urlParts.Count = route.Parts.Count Then Return Nothing
        For Each index In thisParts.Count.Range(0)

            Dim thisPart As String = thisParts.ElementAt(index)
            Dim urlPart As String = urlParts.ElementAt(index)
            ' A variable part whose text equals the URL part literally is not captured and falls
            ' to the equivalence check instead.
            If thisPart.IsVariablePart AndAlso thisPart <> urlPart Then
                Dim variable As String = thisPart.CutLeft("{"c).CutRight("}"c)
                dicVariables.Add(variable, urlPart)
            ElseIf Not thisPart.EsEquivalente(urlPart) Then
                Return Nothing
            End If

        Next

        Return dicVariables

    End Function

    <Extension()> Public Function GetRouteValues(route As RouteAttribute,
                                                 path As String) As RouteValueDictionary

        ' An unmatched path or a Nothing route gives an empty dictionary, not Nothing.
        Dim dicValues As New RouteValueDictionary

        If route IsNot Nothing Then
            Dim dicRoute As StringDictionary(Of String) = route.GetDictionary(path)
            If dicRoute IsNot Nothing Then
                For Each item In dicRoute
                    dicValues.Add(item.Key, item.Value)
                Next
            End If
        End If

        Return dicValues

    End Function

    <Extension()> Public Function Variables(route As RouteAttribute) As IEnumerable(Of String)
        Return route.Parts.Where(Function(p) p.IsVariablePart).Select(Function(p) p.RemoveCurlyBrackets)
    End Function

    <Extension()> Private Function IsVariablePart(part As String) As Boolean
        Return part.StartsWith("{") And part.EndsWith("}")
    End Function

    <Extension()> Public Function Precedence(route As RouteAttribute) As Integer
        ' Counts leading literal parts up to the first variable: parts api, v1, {id}, x give 2.
        Return (From p As String In route.Parts
                Take While Not p.IsVariablePart).Count
    End Function

End Module
