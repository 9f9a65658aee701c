Imports System.Globalization
Imports System.Threading
Imports Crono.Sql
Public Module ExtensionesDeDate
    <Runtime.CompilerServices.Extension>
    Function NullIfMinDate([date] As Date) As Date?
        ' Only Date.MinValue maps to Nothing; every other value, including midnight dates, is
        ' returned unchanged.
        If [date].IsMinDate Then Return Nothing
        Return [date]
    End Function
    <Runtime.CompilerServices.Extension>
    Function NowIfMinDate([date] As Date) As Date
        ' Date.MinValue is replaced with the local current time, read on each call.
        If [date].IsMinDate Then Return Date.Now
        Return [date]
    End Function

    <Runtime.CompilerServices.Extension>
    Function DaysPending(initialDate As Date) As Double
        ' Positive for future dates: a date 36 hours ahead gives about 1.5.
        Return -DaysAgo(initialDate)
    End Function
    <Runtime.CompilerServices.Extension>
    Function DaysAgo(initialDate As Date) As Double
        ' Compares against local Now without looking at Kind, so a UTC value is treated as if it
        ' were local.
        Return Date.Now.Subtract(initialDate).TotalDays
    End Function

    ''' <summary>
    ''' Devuelve un array con todas la fechas entre los dos parámetros
    ''' </summary>
    ''' <param name="d1">Una de las dos fechas</param>
    ''' <param name="d2">Otra de las dos fechas</param>
    ''' <returns>Un array de fechas que son el resultado de empezar por la primera de las dos fechas y llegar a la segunda</returns>
    <Runtime.CompilerServices.Extension>
    Public Function DatesBetween(d1 As Date, d2 As Date) As IEnumerable(Of Date)
        ' Argument order does not matter. Both ends are included, so equal dates give one element.
        Dim first = If(d1 > d2, d2, d1)
        Dim last = If(d1 > d2, d1, d2)

        Dim list As New List(Of Date)

        Dim iter As Date = first
        ' The body runs before the test, so the list is never empty. Times of day are kept: from 1
        ' Jan 10:00 to 2 Jan 09:00 yields only 1 Jan 10:00.
        Do
            list.Add(iter)
            iter = iter.AddDays(1)
        Loop Until iter > last

        Return list
    End Function

    ''' <summary>
    ''' Devuelve un string de la date en formato ISO 8601 YYYY-MM-DD
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>yyyy-MM-dd: Dos primeros para el año en cuatro dígitos, separador “-", mes en dos dígitos y separador "-"</remarks>
    <Runtime.CompilerServices.Extension>
    Public Function ToIsoFormat(value As Date) As String
        ' Invariant culture keeps separators and digits fixed whatever the thread culture is.
        Return value.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Devuelve el siguiente string: "YYYY-Www", un número de año 4 dígitos, un guión, la W mayúscula y el número de semana de 2 dígitos (Ejemplo: "2023-W04"
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function ToYYYYWWW(value As Date) As String
        ' Year and week both come from the same Thursday, so they always agree: 2021-01-01 gives
        ' "2020-W53", not "2021-W53".
        Return $"{value.IsoWeekYear}-W{value.IsoWeek.ToString("D2")}"
    End Function

    ''' <summary>
    ''' Devuelve un string de la hora en 6 caracteres: "HHmmss"
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>HHmmss</remarks>
    <Runtime.CompilerServices.Extension>
    Public Function ToHHMMSS(d As Date) As String
        Return d.ToString("HHmmss")
    End Function

    ''' <summary>
    ''' Devuelve 15 caracteres siguiendo el formato "yyyymmddThhmmss" (ISO 8601, 9075-1:2016 sección 9.2)
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function ToYYYYMMDDTHHMMSS(d As Date) As String
        Return d.ToYYYYMMDD & "T" & d.ToString("HHmmss")
    End Function

    ''' <summary>
    ''' Devuelve un string de la datetime en formato ISO 8601 yyyy-mm-dd HH24:MI:ss
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>yyyy-MM-dd: Dos primeros para el año en cuatro dígitos, separador “-", mes en dos dígitos y separador "-"</remarks>
    <Runtime.CompilerServices.Extension>
    Public Function ToIsoFormatWithTime(value As Date) As String
        Return value.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Devuelve un string de la datetime en formato ISO 8601 yyyy-mm-dd HH24:MI:ss.msmsms
    ''' </summary>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function ToIsoFormatWithMilliseconds(value As Date) As String
        Return value.ToString("yyyy-MM-dd HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' Determina si la fecha tiene componente de hora (horas, minutos, etc.)
    ''' </summary>
    ''' <param name="value"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function IsDateWithTime(value As Date) As Boolean
        Dim zerohours = TimeSpan.Zero
        If value.TimeOfDay <> zerohours Then Return True
        If value.Millisecond <> 0 Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Devuelve un string de la fecha en formato ISO 8601 para usar en nombres de archivo YYYYMMDDTHHMMSS.MS
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function IsoDateForFilename(d As Date) As String
        Return d.IsoDate.Replace(":", String.Empty)
    End Function

    ''' <summary>
    ''' Si es Date.MinValue devuelve True, sino devuelve False
    ''' </summary>
    ''' <param name="t"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function ToStringMs(t As Date) As Boolean
        Return t = Date.MinValue
    End Function

    ''' <summary>
    ''' Devuelve un string de los milisegundos de durac ión entre dos datetimes
    ''' </summary>
    ''' <param name="final">Datetime final de cálculo</param>
    ''' <param name="init">Datetime inicial de cálculo</param>
    ''' <returns></returns>
    ''' <remarks>
    ''' Siendo n los milisegundos, el string resultante será: "n ms"
    ''' Se devuelve un string vacío si cualquiera de los dos objetos de tipo Date que se pasan como parámetro son vacíos.
    ''' </remarks>
    <Runtime.CompilerServices.Extension>
    Public Function ToStringMs(final As Date, init As Date) As String
        ' Either end equal to Date.MinValue gives an empty string. A final earlier than init gives
        ' a negative count.
        If init = Date.MinValue Or final = Date.MinValue Then Return String.Empty
        Dim ms = final.Subtract(init).TotalMilliseconds.Round(0)
        Return String.Format("{0} ms", ms)
    End Function
    ''' <summary>
    ''' Formatea la date parámetro con el formato local de date corta
    ''' </summary>
    ''' <param name="t"></param>
    ''' <returns>Devuelve el string toll de date del Object</returns>
    <Runtime.CompilerServices.Extension>
    Public Function ToLocalDateTimeString(t As Date) As String
        Return t.ToString("g") 'Depende de la configuración local. Date corta y Hora (HH:mm)
    End Function

    ''' <summary>
    ''' Formatea el Object con el formato local de date corta
    ''' </summary>
    ''' <param name="date">Objeto que contiene la date</param>
    ''' <returns>Devuelve el string toll de date del Object</returns>
    <Runtime.CompilerServices.Extension>
    Public Function ToLocalDateString([date] As Date) As String
        Return [date].ToString("d") 'Depende de la configuración local. Date corta
    End Function

    ''' <summary>
    ''' Formatea el Object con el formato local de date larga
    ''' </summary>
    ''' <param name="date">Objeto que contiene la date</param>
    ''' <returns>Devuelve el string toll de date del Object</returns>
    <Runtime.CompilerServices.Extension>
    Function ToLongLocalDateString([date] As Date) As String
        Return [date].ToString("D") 'Depende de la configuración local. Date larga
    End Function

    ''' <summary>
    ''' Dada una fecha, devuelve "Domingo, 19 de Diciembre de 2021" sin los dos primeros tokens "Domingo, ". Se usa en la web para los enunciados y planificación
    ''' </summary>
    ''' <param name="date"></param>
    ''' <returns></returns>
    ''' <remarks>No debe estar en el framework pero no he encontrado otra manera de hacerlo</remarks>
    <Runtime.CompilerServices.Extension>
    Function ToLongLocalDateStringWithoutWeekDay([date] As Date) As String
        ' Keeps the text after the last comma of the culture's long date. When that pattern has no
        ' comma, the whole string is returned.
        Return [date].ToLongLocalDateString.Split(",").Last.TrimAllWhitespace
    End Function
    <Runtime.CompilerServices.Extension>
    Public Function ToShortLocalDateString([date] As Date) As String
        ' The month abbreviation follows the current culture, unlike the ISO formats above.
        Return [date].ToString("d MMM yyyy")
    End Function

    ''' <summary>
    ''' Convierte de DateTimeOffset? (nullable) a Date?
    ''' </summary>
    ''' <param name="date"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function NullableDateTime([date] As DateTimeOffset?) As Date?
        If [date] Is Nothing Then Return Nothing
        ' DateTime drops the offset and keeps the clock time as written, without converting it to
        ' local time.
        Return [date].Value.DateTime
    End Function

    ''' <summary>
    ''' Dado un dia cualquiera devuelve el lunes de esa misma semana.
    ''' </summary>
    ''' <param name="d">Cualquier día</param>
    ''' <returns>Devuelve el lunes de la misma semana que el dia de entrada.</returns>
    ''' <remarks>Se usa para poder calcular la semana del año para casos en los que el calendario ISO de 8601 reclasifica ciertos días como de la semana anterior o posterior</remarks>
    <Runtime.CompilerServices.Extension>
    Public Function Monday(d As Date) As Date
        ' Steps back one day at a time, at most six steps. Date.MinValue is itself a Monday, so
        ' the walk never goes below it.
        If d.DayOfWeek = DayOfWeek.Monday Then Return d.TruncateTime
        Return Monday(d.AddDays(-1))
    End Function

    ''' <summary>
    ''' Three days after the Monday of the Monday-based week, so a Sunday maps to the Thursday
    ''' before it.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Thursday(d As Date) As Date
        Return d.Monday.AddDays(3)
    End Function
    ''' <summary>
    ''' The ISO week-year is the year of the week's Thursday. Early January days can therefore
    ''' belong to the previous year, and late December days to the next: 2021-01-01 gives 2020.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function IsoWeekYear(d As Date) As Integer
        Return d.Thursday.Year
    End Function
    ''' <summary>
    ''' De acuerdo a la norma ISO 8601 calcula la semana de un día.
    ''' </summary>
    ''' <param name="d">Dia para el cual se quiere calcular la semana del año.</param>
    ''' <returns>Devuelve un entero</returns>
    <Runtime.CompilerServices.Extension>
    Public Function IsoWeek(d As Date) As Integer
        ' ISO week 1 is the week holding the year's first Thursday. So the week number is the
        ' count of Thursdays in the Thursday's year up to and including it. Example: 2021-01-01 is
        ' a Friday. Its Thursday is 2020-12-31, and 2020 has 53 Thursdays up to that day, giving
        ' week 53.
        Dim thu = d.Thursday
        Dim year = thu.Year
        Return ExtensionesDeDouble.Range(370, 0) _
            .Select(Function(n) New With {.n = n, .day = New Date(year, 1, 1).AddDays(n)}) _
            .Where(Function(a) a.day <= thu And a.day.DayOfWeek = DayOfWeek.Thursday) _
            .Count
    End Function

    ''' <summary>
    ''' Devuelve True o False si la fecha es la Date.MinValue
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    <Runtime.CompilerServices.Extension>
    Public Function IsMinDate(d As Date) As Boolean
        Return d = Date.MinValue
    End Function

    ''' <summary>
    ''' Suspende la ejecución de este hilo el intervalo de tiempo indicado en el parámetro de entrada
    ''' </summary>
    ''' <param name="ts">Intervalo de tiempo que debe estar suspendido</param>
    <Runtime.CompilerServices.Extension>
    Public Sub Sleep(ts As TimeSpan)
        Thread.Sleep(ts.TotalMilliseconds)
    End Sub
    <Runtime.CompilerServices.Extension>
    Public Sub Beep(ts As TimeSpan, frequency As Integer)
        Console.Beep(frequency, ts.TotalMilliseconds)
        Thread.Sleep(ts.TotalMilliseconds)
    End Sub

    ''' <summary>
    ''' Dada una fecha, devuelve el primer día del mes
    ''' </summary>
    ''' <param name="d"></param>
    ''' <returns></returns>
    ''' <remarks>Si tiene componentes de hora, minutos o segundos, el día que devuelve todos estos componentes serán 0 (medianoche)</remarks>
    <Runtime.CompilerServices.Extension>
    Function FirstDayOfTheMonth(d As Date) As Date
        ' Time and Kind are not carried over; the result is midnight with Kind Unspecified.
        Return New Date(d.Year, d.Month, 1)
    End Function

#Region "Formats and elapsed time"

    ''' <summary>
    ''' The date and time in the form that does not depend on the culture: yyyy-MM-dd HH:mm:ss.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function NeutralDate(d As Date) As String
        Return d.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' ISO 8601 with date and time: yyyy-MM-ddTHH:mm:ss.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Iso8601(d As Date) As String
        Return d.ToString("yyyy-MM-dd'T'HH:mm:ss", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' yyyyMMddTHH:mm:ss.fff (without its colons, the form IsoDateForFilename gives).
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function IsoDate(d As Date) As String
        Return d.ToString("yyyyMMdd'T'HH:mm:ss.fff", CultureInfo.InvariantCulture)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToYYYYMMDD(d As Date) As String
        Return d.ToString("yyyyMMdd", CultureInfo.InvariantCulture)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function ToYYYYMM(d As Date) As String
        Return d.ToString("yyyyMM", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>
    ''' The day of the date, at 00:00.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function TruncateTime(d As Date) As Date
        Return d.Date
    End Function

    ''' <summary>
    ''' The time gone by since the date.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Duration(d As Date) As TimeSpan
        Return Date.Now - d
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function MilisecondsElapsed(d As Date) As Double
        Return (Date.Now - d).TotalMilliseconds
    End Function

    ''' <summary>
    ''' The seconds gone by since the date, rounded to the decimals given.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function SecondsElapsed(d As Date, Optional decimals As Integer = 0) As Double
        Return Math.Round((Date.Now - d).TotalSeconds, decimals)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function MinutesElapsed(d As Date, Optional decimals As Integer = 0) As Double
        Return Math.Round((Date.Now - d).TotalMinutes, decimals)
    End Function

#End Region

    ''' <summary>
    ''' The date without its milliseconds.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function TruncateMiliseconds(d As Date) As Date
        Return d.AddTicks(-(d.Ticks Mod TimeSpan.TicksPerSecond))
    End Function

End Module
