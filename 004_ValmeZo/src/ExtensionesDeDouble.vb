' Small numeric helpers: culture-independent formatting, absolute values, counting decimal digits,
' testing for whole numbers and building integer ranges.
Imports System.Globalization
Imports Sydadex.Sql

Public Module ExtensionesDeDouble

    <System.Runtime.CompilerServices.Extension>
    Public Function ToIsoFormat(value As Double) As String
        Return value.ToString(CultureInfo.InvariantCulture)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function ToIsoFormat(value As Double, min As Double, max As Double) As Boolean
        ' Tests a half-open range: min is included and max is excluded, so 5 with (0, 5) gives
        ' False.
        Return value >= min And value < max
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Absolute(value As Double) As Double
        Return Math.Abs(value)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function Absolute(value As Integer) As Integer
        Return Math.Abs(value)
    End Function

    <System.Runtime.CompilerServices.Extension>
    Public Function NumberOfDecimals(value As Double) As Integer
        ' Uses the current culture's separator to match ToString's output: 3.125 gives "3.125",
        ' which splits into "3" and "125", giving 3.
        Dim array = value.ToString.Split(CurrentThread.CurrentCulture.NumberFormat.NumberDecimalSeparator)
        If array.Count = 1 Then Return 0
        Return array.Last.EmptyIfNull.Count
    End Function

    <System.Runtime.CompilerServices.Extension>
    Function IsInteger(num As Double) As Boolean
        ' A remainder below this tiny threshold counts as whole, so 4.0 gives True and 4.5 gives
        ' False.
        Return Math.Abs(num Mod 1) < 4.94E-322
    End Function

    ''' <summary>
    ''' So many consecutive integers from the start: Range(3, 5) gives 5, 6, 7.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function Range(count As Integer, Optional start As Integer = 0) As IEnumerable(Of Integer)
        ' Math.Max turns a negative count into an empty sequence instead of an
        ' ArgumentOutOfRangeException from Enumerable.Range.
        Return Enumerable.Range(start, Math.Max(0, count))
    End Function

End Module
