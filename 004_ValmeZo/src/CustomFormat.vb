''' <summary>
''' Passes the user-supplied StringFormat unchanged as the display, spreadsheet and dx format. The
''' web format is an empty ColumnFormatWeb with no column type set.
''' </summary>
<Sql.Sdl("CUSTOM FORMAT"), Sql.Description(GetType(Language.Literals), "Custom")>
Public Class CustomFormat
    Implements IFormat

    Public Property StringFormat As String

    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        Return StringFormat
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        Return New ColumnFormatWeb
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Return StringFormat
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        Return StringFormat.ToDxFormat(precision:=Nothing)
    End Function
End Class
