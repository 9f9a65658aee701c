' Reads the ExtensionDescriptionAttribute on FileExtensions values to give their extensions,
' patterns and file-dialog filter strings.
Imports System.Runtime.CompilerServices

Public Module ExtensionesDeFileExtensions

    ''' <summary>
    ''' Returns all valid extensions, without [dot]
    ''' </summary>
    <Extension>
    Public Function Extensions(obj As FileExtensions) As IEnumerable(Of String)
        Dim ed As ExtensionDescriptionAttribute = ExtensionDescription(obj)
        ' A value without the attribute yields no extensions. Otherwise each listed extension
        ' loses its first character, the dot, so ".csv" becomes "csv".
        If ed Is Nothing Then
            Return New String() {}
        Else
            Return ed.Extensiones.
                  Select(Function(ext) ext.Substring(1)).
                  ToList
        End If
    End Function

    <Extension>
    Public Function DefaultExtension(obj As FileExtensions) As String
        ' The first listed extension, or Nothing when there is none.
        Return obj.Extensions.FirstOrDefault
    End Function

    Private Function ExtensionDescription(obj As FileExtensions) As ExtensionDescriptionAttribute
        Return obj.GetEnumAttributeOnce(Of ExtensionDescriptionAttribute)
    End Function

    <Extension>
    Public Function Pattern(obj As FileExtensions) As String
        Return ExtensionDescription(obj).Pattern
    End Function

    <Extension>
    Public Function Patterns(obj As FileExtensions) As IEnumerable(Of String)
        Return ExtensionDescription(obj).Extensiones
    End Function

    <Extension>
    Public Function [ToFilter](obj As FileExtensions) As String
        Return ExtensionDescription(obj).ToFilter
    End Function

    <Extension>
    Public Function [ToFilter](extensiones As IEnumerable(Of FileExtensions)) As String
        Dim _controlOpcionCompatibles = String.Empty
        ' With two or more values, a combined entry comes first: the CompatibleFiles label, then
        ' the distinct patterns joined by " ," and again by ";", as in "(.csv ,.txt)|.csv;.txt|".
        ' Each value's own filter follows, joined with "|". A single value gives just its own
        ' filter.
        If extensiones.Count > 1 Then
            Dim compatibles = extensiones.SelectMany(Function(extDesc) ExtensionDescription(extDesc).Extensiones).Distinct.ToList
            _controlOpcionCompatibles = $"{Language.Literals.CompatibleFiles} ({String.Join(" ,", compatibles)})|{String.Join(";", compatibles)}|"
        End If
        Return _controlOpcionCompatibles & String.Join("|", extensiones.Select(Function(s) s.ToFilter))
    End Function

End Module
