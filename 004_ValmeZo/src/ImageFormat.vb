''' <summary>
''' Image columns have no display format, since DisplayFormat returns Nothing, and get an untyped
''' web format. The spreadsheet output falls back to General, and asking for a dx format throws
''' NotImplementedException.
''' </summary>
<Sql.Sdl("IMAGE FORMAT"), Sql.Description(GetType(Language.Literals), "Image")>
Public Class ImageFormat
    Implements IFormat

    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return Nothing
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
