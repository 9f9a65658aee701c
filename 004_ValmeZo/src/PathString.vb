''' <summary>
''' The path part of a request or of a site route ("/dir/page.html", "dir/page.html"): its text as
''' given (Nothing is the empty path) and its segments. Unlike the path of ASP.NET requests it does
''' not require the leading "/", since the site code strips it (GetAbsolutePath) and routes are
''' written without it; it converts to and from String and the ASP.NET PathString.
''' </summary>
Public Class PathString

    Public ReadOnly Property Value As String

    Public Sub New(value As String)
        Me.Value = If(value, String.Empty)
    End Sub

    ''' <summary>
    ''' False for the empty path.
    ''' </summary>
    Public ReadOnly Property HasValue As Boolean
        Get
            Return Value.Length > 0
        End Get
    End Property

    Public Overrides Function ToString() As String
        Return Value
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, PathString)
        Return other IsNot Nothing AndAlso String.Equals(Value, other.Value, StringComparison.Ordinal)
    End Function

    Public Overrides Function GetHashCode() As Integer
        Return Value.GetHashCode
    End Function

    Public Shared Widening Operator CType(path As String) As PathString
        Return New PathString(path)
    End Operator

    Public Shared Widening Operator CType(path As PathString) As String
        Return path?.Value
    End Operator

    Public Shared Widening Operator CType(path As Microsoft.AspNetCore.Http.PathString) As PathString
        Return New PathString(path.Value)
    End Operator

    ''' <summary>
    ''' The ASP.NET form, which always starts with "/".
    ''' </summary>
    Public Shared Widening Operator CType(path As PathString) As Microsoft.AspNetCore.Http.PathString
        If path Is Nothing OrElse Not path.HasValue Then Return Microsoft.AspNetCore.Http.PathString.Empty
        Return New Microsoft.AspNetCore.Http.PathString(If(path.Value.StartsWith("/"), path.Value, "/" & path.Value))
    End Operator

End Class
