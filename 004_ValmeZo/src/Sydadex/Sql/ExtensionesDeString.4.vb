Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    Partial Public Module ExtensionesDeString

        ''' <summary>
        ''' Whether any of the texts is found inside text (case-sensitive).
        ''' </summary>
        <Extension>
        Public Function ContainsAny(text As String, values As String()) As Boolean
            If text Is Nothing OrElse values Is Nothing Then Return False
            Return values.Any(Function(v) v IsNot Nothing AndAlso text.Contains(v))
        End Function

    End Module

End Namespace
