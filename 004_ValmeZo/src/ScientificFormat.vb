' Scientific notation with a configurable decimal count. Display uses the .NET "E" specifier, and
' the Excel pattern adds an exponent suffix to a NumberFormat pattern with no separator. The web
' format is untyped, and ToDxFormat throws NotImplementedException.
Imports Crono.Sql

<Sql.Sdl("SCIENTIFIC FORMAT"), Sql.Description(GetType(Language.Literals), "Scientific")>
Public Class ScientificFormat
    Implements IFormat

    Private Const ExcelScientificFormatSufix As String = "E+00"
    <DontSerializeDefaultValue> Public Property NumberOfDecimals As Integer
    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return $"E{NumberOfDecimals}"
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        Return New ColumnFormatWeb
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Dim nf As New NumberFormat(NumberOfDecimals) With {.ShowThousandsSeparator = False}
        ' For example, 3 decimals gives "0.000E+00", so Excel shows a signed exponent of at least
        ' two digits.
        Return $"{nf.ToExcelFormat}{ExcelScientificFormatSufix}"
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        Throw New NotImplementedException
    End Function
End Class
