''' <summary>
''' Formats a TimeSpan as a duration. Days show only from 86400 seconds and hours only from 3600
''' seconds; shorter spans show just minutes and seconds. A fraction of up to numberOfMilliseconds
''' digits is added only when the truncated millisecond part is nonzero. With 2 digits, 345 ms gives
''' 34 and adds '.FF', while 5 ms gives 0 and adds nothing.
''' </summary>
Public Module ExtensionesDeTimeSpan

    Private Function RecomendendFormat(timeSpan As TimeSpan, numberOfMilliseconds As Integer) As String
        Dim format As String

        If timeSpan.TotalSeconds >= 86400 Then
            format = "d'.'hh':'mm':'ss"
        ElseIf timeSpan.TotalSeconds >= 3600 Then
            format = "hh':'mm':'ss"
        Else
            format = "mm':'ss"
        End If

        If numberOfMilliseconds > 0 AndAlso Math.Floor(timeSpan.Milliseconds / 10 ^ (3 - numberOfMilliseconds)) > 0 Then
            format += "'.'" & New String("F"c, numberOfMilliseconds)
        End If

        Return format
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToDurationString(timeSpan As TimeSpan) As String
        Return timeSpan.ToDurationString(0)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToDurationString(timeSpan As TimeSpan, numberOfMilliseconds As Integer) As String
        Dim format = RecomendendFormat(timeSpan, numberOfMilliseconds)
        Return timeSpan.ToString(format)
    End Function

End Module
