''' <summary>
''' Serves static files from a directory mounted under a route. The request path's segments after
''' the route prefix are joined into a relative path inside the directory. A file is returned only
''' when it exists and resolves inside that directory; otherwise the response is a 404 with a text
''' body.
''' </summary>
Public Class CmlResourceHttpContentCreator
    Implements IHttpResponseCreator

    ReadOnly Directory As IO.DirectoryInfo

    ReadOnly RoutePath As RouteString
    ReadOnly PresegmentsCount As Integer

    Public Sub New(ByVal dir As IO.DirectoryInfo, routePath As RouteString)
        Me.Directory = dir
        Me.RoutePath = routePath
        ' The route's last segment stands for the file part, so for route static/{file} one
        ' segment is skipped, and request static/css/site.css maps to css\site.css.
        Me.PresegmentsCount = Me.RoutePath.Segments.Count - 1
    End Sub

    Public Function [File](path As PathString) As IO.FileInfo
        Dim relativeFilePath As String = String.Join("\", path.Segments.Skip(Me.PresegmentsCount))
        Return Me.Directory.Combine(relativeFilePath)
    End Function

    Public Function GetResponse(path As PathString, engine As EngineContext) As Net.Http.HttpResponseMessage Implements IHttpResponseCreator.GetResponse
        Return GetResponse(path)
    End Function

    Private Function GetResponse(path As PathString) As Net.Http.HttpResponseMessage

        Dim file As IO.FileInfo = Me.File(path)
        ' The containment check runs before Exists, so a path using .. to climb out of the
        ' directory gets a 404 even when the target file exists.
        If file IsNot Nothing AndAlso Me.IsInsideDirectory(file) AndAlso file.Exists Then
            Return file.ToHttpResponse
        Else
            Return New Net.Http.HttpResponseMessage(Net.HttpStatusCode.NotFound) With {.Content = New Net.Http.StringContent(Language.Literals._404FileNotFound)}
        End If


    End Function

    Private Function IsInsideDirectory(file As IO.FileInfo) As Boolean
        Dim basePath As String = IO.Path.GetFullPath(Me.Directory.FullName)
        ' A trailing separator is added so that a sibling such as C:\files2 cannot pass a prefix
        ' check against C:\files.
        If Not basePath.EndsWith(IO.Path.DirectorySeparatorChar) AndAlso Not basePath.EndsWith(IO.Path.AltDirectorySeparatorChar) Then
            basePath &= IO.Path.DirectorySeparatorChar
        End If
        ' GetFullPath resolves any .. segments before the comparison, so the prefix test sees the
        ' real target.
        Dim filePath As String = IO.Path.GetFullPath(file.FullName)
        Dim comparison As StringComparison = If(OperatingSystem.IsWindows(), StringComparison.OrdinalIgnoreCase, StringComparison.Ordinal)
        Return filePath.StartsWith(basePath, comparison)
    End Function

End Class
