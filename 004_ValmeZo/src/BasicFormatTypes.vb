''' <summary>
''' Three basic formats; Default is value 0, then unformatted text and hyperlink.
''' </summary>
Public Enum BasicFormatTypes
    [Default]
    TextWithoutFormat
    Hyperlink
End Enum
