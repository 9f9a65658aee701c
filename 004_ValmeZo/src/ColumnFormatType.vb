''' <summary>
''' Column display formats used by IColumnFormatWeb; Text, value 0, is the default.
''' </summary>
Public Enum ColumnFormatType
    Text
    Hyperlink
    Number
    [Date]
    Currency
    Percentage
End Enum
