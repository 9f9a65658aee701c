Imports System.Runtime.CompilerServices

''' <summary>
''' The version of a first release, taken from its date.
''' </summary>
Public Module ExtensionesDeReleaseVersion

    ''' <summary>
    ''' The version of a date: year.month.day (2026-12-15 gives 2026.12.15).
    ''' </summary>
    <Extension>
    Public Function Version([date] As Date) As Version
        Return New Version([date].Year, [date].Month, [date].Day)
    End Function

End Module
