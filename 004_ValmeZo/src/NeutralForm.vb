' Turns values into culture-independent text. FormatNeutral renders numbers with the invariant
' culture by default, dates as ISO 8601, and null, DBNull or Undefined as empty.
' SerializeForJavascript builds literal text for scripts, recursing into collections and handing
' numbers to ToNeutralForm.
Imports System.Globalization
Imports Sydadex.Sql

Public MustInherit Class NeutralForm : Implements Sydadex.Sql.IStatic

    Public Shared Function SerializeForJavascript(obj As Object) As String

        If obj.GetType.IsEnumerableType Then
            ' Each element is serialized recursively and the results are comma-joined before
            ' AddBrackets wraps them; an unsupported element type contributes Nothing.
            Return DirectCast(obj, IEnumerable).Cast(Of Object).
                  Select(Function(item) SerializeForJavascript(item)).JoinComma.AddBrackets
        ElseIf TypeOf obj Is String Then
            ' Backslashes are escaped before quotes so the backslash added for a quote is not
            ' doubled: it's becomes 'it\'s'.
            Return String.Format("'{0}'", DirectCast(obj, String).Replace("\", "\\").Replace("'", "\'"))
        ElseIf obj.GetType.IsNumericType Then
            Return ToNeutralForm(obj)
        Else
            Return Nothing
        End If

    End Function

    Public Shared Function FormatNeutral(valor As Object, Optional culture As CultureInfo = Nothing) As String
        If valor Is Nothing Or valor Is DBNull.Value Then
            Return ""
        ElseIf valor.GetType.IsNumericType Then
            If culture Is Nothing Then culture = CultureInfo.InvariantCulture
            ' Every numeric type passes through Double, so 3 renders as "3" and 2.5 as "2.5" under
            ' the invariant culture.
            Return CDbl(valor).ToString(culture)
        ElseIf TypeOf valor Is Date Then
            Return CDate(valor).Iso8601
        ElseIf valor Is Undefined.Value Then
            Return String.Empty
        Else
            Return valor.ToString
        End If
    End Function

    Public Shared Function ToNeutralForm(obj As Object) As String
        Return FormatNeutral(obj, CultureInfo.InvariantCulture)
    End Function
End Class
