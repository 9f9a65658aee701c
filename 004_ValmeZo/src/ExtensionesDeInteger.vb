Public Module ExtensionesDeInteger

    ''' <summary>True if i is between [min, max]</summary>
    <Runtime.CompilerServices.Extension()>
    Public Function IsBetween(i As Integer, min As Integer, max As Integer) As Boolean
        ' Both ends are inclusive, e.g. IsBetween(5, 0, 5) is True.
        Return (min <= i And i <= max)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function IsBetween(i As Double, min As Double, max As Double) As Boolean
        ' The Double overload excludes max, so IsBetween(5.0, 0, 5) is False, unlike the
        ' Integer overload.
        Return (min <= i And i < max)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function ToChar(Ascii As Integer) As Char
        Return Convert.ToChar(Ascii)
    End Function

    ''' <summary>Returns the multiple of the specified multiple that is nearest to num without exceeding it
    ''' (for example, num = 17 and multiple = 5 returns 15).</summary>
    <Runtime.CompilerServices.Extension()>
    Public Function RoundMultiple(num As Integer, multiple As Integer) As Integer
        ' The division is floating-point and Floor rounds toward negative infinity, so num =
        ' -17 and multiple = 5 gives -20. A multiple of 0 yields NaN, and converting NaN to
        ' Integer throws OverflowException.
        Return Math.Floor(num / multiple) * multiple
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToInt(number As Long) As Integer
        ' Values outside the Integer range throw OverflowException.
        Return CInt(number)
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ToInt(number As Decimal) As Integer
        ' Convert.ToInt32 rounds to the nearest integer with ties to even, so 2.5 gives 2 and
        ' 3.5 gives 4.
        Return Convert.ToInt32(number)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function UnixEpochToDateTime(unixTime As Long) As DateTime
        ' The UTC instant is converted to the local time zone of the machine running the code.
        Return DateTimeOffset.FromUnixTimeSeconds(unixTime).LocalDateTime 'Note, To preserve accuracy, the resultant DateTimeOffset instance has an offset value of TimeSpan.Zero.
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function MiliseconsToTimeSpan(milliseconds As Integer) As TimeSpan
        Return TimeSpan.FromMilliseconds(milliseconds)
    End Function

    <Runtime.CompilerServices.Extension()>
    Public Function MinutesToTimeSpan(minutes As Integer) As TimeSpan
        Return TimeSpan.FromMinutes(minutes)
    End Function

    ''' <summary>
    ''' Stops the current thread for so many milliseconds.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Sub Sleep(milliseconds As Integer)
        Threading.Thread.Sleep(milliseconds)
    End Sub

    ''' <summary>
    ''' The code of the character.
    ''' </summary>
    <Runtime.CompilerServices.Extension()>
    Public Function Ascii(c As Char) As Integer
        Return AscW(c)
    End Function

End Module
