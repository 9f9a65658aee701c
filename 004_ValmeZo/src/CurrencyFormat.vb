' Currency format whose symbol is taken from the current thread culture when the object is
' constructed. Each output carries NumberOfDecimals. GetDisplayFormat works on a clone of the
' culture's number settings, so changing the symbol and decimals there never alters the shared
' culture. ToExcelFormat builds on NumberFormat's pattern, with thousands separators on, and adds
' a symbol part.
Imports Crono.Sql

<Sql.Sdl("CURRENCY FORMAT"), Sql.Description(GetType(Language.Literals), "Currency")>
Public Class CurrencyFormat
    Implements IFormat

    Public Sub New()
        ' The symbol is captured once, so a later change of thread culture does not update an
        ' existing instance.
        Me.CurrencySymbol = CurrentThread.CurrentCulture.NumberFormat.CurrencySymbol
    End Sub

    Public Sub New(numberOfDecimals As Integer)
        Me.CurrencySymbol = CurrentThread.CurrentCulture.NumberFormat.CurrencySymbol
        Me.NumberOfDecimals = numberOfDecimals
    End Sub

    Public Shared Function GetDisplayFormat(decimals As Integer, symbol As String) As String
        ' NumberFormatInfo.Clone returns a writable copy, even when the current culture's own
        ' instance is read-only.
        Dim culture = CType(CurrentThread.CurrentCulture.NumberFormat.Clone, System.Globalization.NumberFormatInfo)
        culture.CurrencySymbol = symbol
        culture.CurrencyDecimalDigits = decimals
        Return culture.DisplayCurrencyPattern
    End Function

    <DontSerializeDefaultValue> Public Property NumberOfDecimals As Integer
    Public Property CurrencySymbol As String

    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return GetDisplayFormat(NumberOfDecimals, CurrencySymbol)
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        Return New ColumnFormatWeb With {.ColumnFormatType = ColumnFormatType.Currency, .NumberDecimalDigits = NumberOfDecimals, .CurrencySymbol = CurrencySymbol}
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Dim numberFormat As New NumberFormat(NumberOfDecimals) With {.ShowThousandsSeparator = True}
        Dim symbolFormat = "$"
        ' With 2 decimals and the culture's own symbol the result is "#,##0.00 $". With a
        ' different symbol such as "€" it becomes "#,##0.00 [$€]", the Excel syntax for a literal
        ' currency symbol.
        If CurrencySymbol <> CurrentThread.CurrentCulture.NumberFormat.CurrencySymbol Then symbolFormat = $"[${CurrencySymbol}]"
        Return $"{numberFormat.ToExcelFormat} {symbolFormat}"
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        Return "currency".ToDxFormat(NumberOfDecimals)
    End Function
End Class
