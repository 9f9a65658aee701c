Imports System.Runtime.CompilerServices

''' <summary>
''' Members the site code needs on request paths ("/dir/page.html").
''' </summary>
Public Module ExtensionesDePathString

    ''' <summary>
    ''' The non-empty parts between "/", so "/a/b/" gives a, b and the empty path gives none.
    ''' </summary>
    <Extension>
    Public Function Segments(path As PathString) As IEnumerable(Of String)
        If path Is Nothing OrElse Not path.HasValue Then Return Array.Empty(Of String)()
        Return path.Value.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
    End Function

    ''' <summary>
    ''' The kind of content of the path's file, from its extension ("x.css" gives css); unknown
    ''' when there is no extension or no member for it.
    ''' </summary>
    <Extension>
    Public Function MimeType(path As PathString) As MimeType
        Dim ext = IO.Path.GetExtension(If(path?.Value, String.Empty)).TrimStart("."c)
        Dim result As ValmeZo.MimeType
        If ext.Length > 0 AndAlso Not ext.Contains(" ") AndAlso [Enum].TryParse(ext, True, result) AndAlso [Enum].IsDefined(GetType(ValmeZo.MimeType), result) Then Return result
        Return ValmeZo.MimeType.unknown
    End Function

    ''' <summary>
    ''' The link that leads from the page at path to target, relative to the page's folder, as a
    ''' static copy of the site needs it: from "/a/b/page.html", "/a/c/x.html" gives "../c/x.html"
    ''' and "/a/b/y.html?q=1" gives "y.html?q=1". Absolute URLs, bookmarks ("#x") and an empty
    ''' target are returned unchanged; a relative target is first resolved against the page's
    ''' folder.
    ''' </summary>
    <Extension>
    Public Function PathTo(path As PathString, target As String) As String
        If String.IsNullOrEmpty(target) OrElse target.StartsWith("#") OrElse target.Contains("://") Then Return target
        Dim suffixStart = target.IndexOfAny({"?"c, "#"c})
        Dim suffix = If(suffixStart < 0, String.Empty, target.Substring(suffixStart))
        Dim targetPath = If(suffixStart < 0, target, target.Substring(0, suffixStart)).Replace("\"c, "/"c)

        Dim fromDir = path.Segments.ToList
        ' The last segment of a path that does not end in "/" is the page itself.
        If fromDir.Count > 0 AndAlso Not If(path?.Value, String.Empty).EndsWith("/") Then fromDir.RemoveAt(fromDir.Count - 1)

        Dim targetParts As New List(Of String)
        If Not targetPath.StartsWith("/") Then targetParts.AddRange(fromDir)
        For Each part In targetPath.Split({"/"c}, StringSplitOptions.RemoveEmptyEntries)
            If part = "." Then Continue For
            If part = ".." Then
                If targetParts.Count > 0 Then targetParts.RemoveAt(targetParts.Count - 1)
            Else
                targetParts.Add(part)
            End If
        Next
        Dim endsInFolder = targetPath.EndsWith("/")

        Dim common = 0
        Dim lastTarget = If(endsInFolder, targetParts.Count, targetParts.Count - 1)
        While common < fromDir.Count AndAlso common < lastTarget AndAlso String.Equals(fromDir(common), targetParts(common), StringComparison.OrdinalIgnoreCase)
            common += 1
        End While

        Dim result As New List(Of String)
        For i = common To fromDir.Count - 1
            result.Add("..")
        Next
        result.AddRange(targetParts.Skip(common))
        Dim relative = String.Join("/", result)
        If endsInFolder AndAlso relative.Length > 0 Then relative &= "/"
        If relative.Length = 0 Then relative = If(endsInFolder OrElse targetParts.Count = 0, "./", targetParts.Last)
        Return relative & suffix
    End Function

End Module
