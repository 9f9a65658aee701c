''' <summary>
''' Fixed duration format with no settings. The web output is an empty ColumnFormatWeb and the
''' spreadsheet output is General. Calling ToDxFormat throws NotImplementedException.
''' </summary>
<Sql.Sdl("DURATION FORMAT"), Sql.Description(GetType(Language.Literals), "Duration")>
Public Class DurationFormat
    Implements IFormat

    ''' <summary>
    ''' A custom TimeSpan pattern with quoted literal separators; 1 day, 2 h, 3 min, 4 s renders as
    ''' "1.02:03:04".
    ''' </summary>
    Public Const StringFormat As String = "d'.'hh':'mm':'ss"
    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return StringFormat
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        Return New ColumnFormatWeb
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Return BasicFormat.ExcelGeneralFormat
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        Throw New NotImplementedException
    End Function
End Class
