''' <summary>
''' Date and time format holding a .NET format string, which is used both for display and as the web
''' date format. The spreadsheet output is always General. The dx output has only two cases: short
''' date or short date and time.
''' </summary>
<Sql.Sdl("DATETIME FORMAT"), Sql.Description(GetType(Language.Literals), "DateAndTime")>
Public Class DateTimeFormat
    Implements IFormat

    ''' <summary>
    ''' Mixes standard single-letter patterns with custom ones; "%M" and "%d" use the % prefix so
    ''' .NET reads a lone specifier as custom instead of standard.
    ''' </summary>
    Public Shared ReadOnly KnownDateTimeFormats As IEnumerable(Of String) =
        {"d", "D", "f", "F", "g", "G", "t", "T", "M" _
        , "d-MMM-yyyy", "d-MMM-yy", "MMMMM", "MMM", "yyyy", "yy", "%M", "%d", "MMMMM yyyy", "MMM yyyy" _
        , "o", "u" _
        , "dd/MM/yyyy hh:mm:sszzz", "dd/MM/yyyy hh:mmzzz"
        }
    Public Property StringFormat As String

    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return StringFormat
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        Return New ColumnFormatWeb With {.ColumnFormatType = ColumnFormatType.Date, .DateFormat = StringFormat}
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Return BasicFormat.ExcelGeneralFormat
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        ' Only an exact "d" maps to shortdate; any other pattern, including Nothing, gets
        ' shortDateShortTime.
        If StringFormat = "d" Then Return "shortdate".ToDxFormat(precision:=Nothing)
        Return "shortDateShortTime".ToDxFormat(precision:=Nothing)
    End Function
End Class
