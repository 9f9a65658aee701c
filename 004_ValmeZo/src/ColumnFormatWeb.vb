' Turns a column's chosen format kind and its settings into a display format string. Text yields
' an empty string and Date returns the DateFormat text unchanged. Currency, Number and Percentage
' each hand only their relevant settings to a helper's GetDisplayFormat, and an unlisted kind
' yields Nothing.
Imports ValmeZo.Language.Literals
Imports Sydadex.DatasetDefinition
Imports System.Text.Json
Imports Sydadex.Sql

Public Class ColumnFormatWeb
    Implements IColumnFormatWeb

    Public Property ColumnFormatType As ColumnFormatType = ValmeZo.ColumnFormatType.Text Implements IColumnFormatWeb.ColumnFormatType
    Public Property NumberDecimalDigits As Integer = 0 Implements IColumnFormatWeb.NumberDecimalDigits
    Public Property ShowThousandsSeparator As Boolean = True Implements IColumnFormatWeb.ShowThousandsSeparator
    Public Property DateFormat As String = "d" Implements IColumnFormatWeb.DateFormat
    Public Property CurrencySymbol As String = "€" Implements IColumnFormatWeb.CurrencySymbol

    ''' <summary>
    ''' Settings the current kind does not use are ignored: for example ShowThousandsSeparator only
    ''' matters for Number, and CurrencySymbol only for Currency.
    ''' </summary>
    Public Function DisplayFormat() As String
        Select Case ColumnFormatType
            Case ValmeZo.ColumnFormatType.Text
                Return String.Empty
            Case ValmeZo.ColumnFormatType.Currency
                Return CurrencyFormat.GetDisplayFormat(NumberDecimalDigits, CurrencySymbol)
            Case ValmeZo.ColumnFormatType.Date
                Return DateFormat
            Case ValmeZo.ColumnFormatType.Number
                Return NumberFormat.GetDisplayFormat(NumberDecimalDigits, ShowThousandsSeparator)
            Case ValmeZo.ColumnFormatType.Percentage
                Return PercentageFormat.GetDisplayFormat(NumberDecimalDigits)
            ' Nothing here is distinct from the String.Empty returned for Text.
            Case Else
                Return Nothing
        End Select
    End Function
End Class
