' Numeric format made of a decimal count and a thousands-separator flag, which defaults to True.
' It is expressed as a .NET standard string, web column settings, an Excel pattern and dx
' fixedPoint. CurrencyFormat, PercentageFormat and ScientificFormat build their Excel patterns by
' calling ToExcelFormat on a NumberFormat.
Imports Crono.Sql

<Sql.Sdl("NUMBER FORMAT"), Sql.Description(GetType(Language.Literals), "Number")>
Public Class NumberFormat
    Implements IFormat

    Public Sub New()
    End Sub

    Public Sub New(numDecimals As Integer)
        Me.NumberOfDecimals = numDecimals
    End Sub

    Public Shared Function GetDisplayFormat(decimals As Integer, showSeparator As Boolean) As String
        Dim sFormat = "N"
        ' For example, (2, True) gives "N2" and (2, False) gives "F2".
        If showSeparator = False Then sFormat = "F"
        Return $"{sFormat}{decimals}"
    End Function

    <DontSerializeDefaultValue> Public Property NumberOfDecimals As Integer
    <DontSerializeDefaultValue, DefaultValue(True)>
    Public Property ShowThousandsSeparator As Boolean = True
    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return GetDisplayFormat(NumberOfDecimals, ShowThousandsSeparator)
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        Return New ColumnFormatWeb With {.ColumnFormatType = ColumnFormatType.Number, .NumberDecimalDigits = NumberOfDecimals, .ShowThousandsSeparator = ShowThousandsSeparator}
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Dim toReturn As String = String.Empty
        If Me.ShowThousandsSeparator = True Then toReturn = "#,##"
        toReturn = $"{toReturn}0"
        ' With 2 decimals and the separator the result is "#,##0.00", and with 0 decimals and no
        ' separator it is "0". A negative count adds no fraction part.
        If NumberOfDecimals > 0 Then toReturn = $"{toReturn}.{New String("0"c, NumberOfDecimals)}"
        Return toReturn
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        Return "fixedPoint".ToDxFormat(NumberOfDecimals)
    End Function
End Class
