' XML-serialized column format: a ColumnFormatType plus decimal digits, thousands separator, date
' format and currency symbol.
Imports Sydadex.Sql

<SDL("COLUMN FORMAT", SerializationModes.XML)>
Public Interface IColumnFormatWeb
    Property ColumnFormatType As ColumnFormatType
    Property NumberDecimalDigits As Integer
    Property ShowThousandsSeparator As Boolean
    Property DateFormat As String
    Property CurrencySymbol As String
End Interface
