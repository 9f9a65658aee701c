' Converts time zones to IANA names and back. A zone id already in IANA form is kept, Windows and
' Rails ids are mapped through TimeZoneConverter, and an unrecognised id is returned unchanged.
' Turning a name back into a zone falls back to the local zone when the name is empty or cannot be
' resolved.
Imports ValmeZo
Imports Sydadex.Sql

Public Class IanaTimeZone
    Implements IIanaTimeZone

    Public Function GetIanaCode(tz As TimeZoneInfo) As String Implements IIanaTimeZone.GetIanaCode

        Dim curr = tz.Id
        If TimeZoneConverter.TZConvert.KnownIanaTimeZoneNames.Contains(curr) Then
            Return curr
        ElseIf TimeZoneConverter.TZConvert.KnownWindowsTimeZoneIds.Contains(curr) Then
            ' "001" asks for the default mapping, so "Pacific Standard Time" gives
            ' "America/Los_Angeles".
            Return TimeZoneConverter.TZConvert.WindowsToIana(curr, "001")
        ElseIf TimeZoneConverter.TZConvert.KnownRailsTimeZoneNames.Contains(curr) Then
            Return TimeZoneConverter.TZConvert.RailsToIana(curr)
        Else
            Return curr
        End If

    End Function

    Public Function CurrentIanaCode() As String Implements IIanaTimeZone.CurrentIanaCode
        Return GetIanaCode(TimeZoneInfo.Local)
    End Function

    Public Function GetTimeZone(tz As String) As TimeZoneInfo Implements IIanaTimeZone.GetTimeZone
        If tz.IsNullOrEmpty Then
            Return TimeZoneInfo.Local
        Else
            Try
                Return TimeZoneConverter.TZConvert.GetTimeZoneInfo(tz)
            Catch ex As Exception
                Return TimeZoneInfo.Local
            End Try
        End If
    End Function

End Class
