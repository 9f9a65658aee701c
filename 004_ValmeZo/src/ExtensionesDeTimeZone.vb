''' <summary>
''' Returns a time zone's IANA code through the shared converter, or Nothing when no converter is
''' set.
''' </summary>
Public Module ExtensionesDeTimeZone

    <Runtime.CompilerServices.Extension()>
    Public Function IanaCode(tz As TimeZoneInfo) As String
        Return Statics.IanaTimeZone?.GetIanaCode(tz)
    End Function

End Module
