''' <summary>
''' Converts between .NET TimeZoneInfo objects and IANA zone codes in both directions, including for
''' the current zone.
''' </summary>
Public Interface IIanaTimeZone
    Function GetIanaCode(tz As TimeZoneInfo) As String
    Function CurrentIanaCode() As String
    Function GetTimeZone(tz As String) As TimeZoneInfo
End Interface
