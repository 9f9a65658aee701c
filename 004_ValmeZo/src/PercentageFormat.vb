' Percentage format whose only setting is a decimal count. It maps to the .NET "P" standard
' string, a percentage web column and dx percent. Its Excel pattern comes from NumberFormat with
' the thousands separator off, followed by a percent sign.
Imports Crono.Sql

<Sql.Sdl("PERCENTAGE FORMAT"), Sql.Description(GetType(Language.Literals), "Percentage")>
Public Class PercentageFormat
    Implements IFormat

    Public Sub New()
    End Sub

    Public Sub New(numDecimals As Integer)
        Me.NumberOfDecimals = numDecimals
    End Sub

    Public Shared Function GetDisplayFormat(decimals As Integer) As String
        Return $"P{decimals}"
    End Function

    <DontSerializeDefaultValue> Public Property NumberOfDecimals As Integer

    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return GetDisplayFormat(NumberOfDecimals)
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        Return New ColumnFormatWeb With {.ColumnFormatType = ColumnFormatType.Percentage, .NumberDecimalDigits = NumberOfDecimals}
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Dim nf As New NumberFormat(NumberOfDecimals) With {.ShowThousandsSeparator = False}
        ' For example, 1 decimal gives "0.0 %". In Excel a % in the pattern multiplies the value
        ' by 100, in line with .NET "P".
        Return $"{nf.ToExcelFormat()} %"
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        Return "percent".ToDxFormat(NumberOfDecimals)
    End Function
End Class
