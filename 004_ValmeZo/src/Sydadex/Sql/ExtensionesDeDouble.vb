Imports System.Globalization
Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Numbers written and rounded the same way whatever the culture.
    ''' </summary>
    Public Module ExtensionesDeDouble

        ''' <summary>
        ''' The number with a point for decimals and no thousands separator ("1234.5").
        ''' </summary>
        <Extension>
        Public Function ToNeutralFormat(value As Double) As String
            Return value.ToString("R", CultureInfo.InvariantCulture)
        End Function

        <Extension>
        Public Function ToNeutralFormat(value As Decimal) As String
            Return value.ToString(CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' The number rounded to the nearest integer (halves away from zero).
        ''' </summary>
        <Extension>
        Public Function ToInt(value As Double) As Integer
            Return CInt(Math.Round(value, MidpointRounding.AwayFromZero))
        End Function

    End Module

End Namespace
