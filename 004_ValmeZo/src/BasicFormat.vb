' Maps one BasicFormatTypes value to display, web, spreadsheet and dx formats. Only
' TextWithoutFormat changes the display result, and only Hyperlink changes the web column type.
' Every other case falls back to a default: Nothing for display and dx, a Text web column, and
' General for the spreadsheet.
Imports Crono.Sql

<Sql.Description(GetType(Language.Literals), "Basics")>
Public Class BasicFormat
    Implements IFormat

    Public Const ExcelGeneralFormat As String = "General"

    <DontSerializeDefaultValue, DefaultValue(BasicFormatTypes.Default)>
    Public Property FormatType As BasicFormatTypes
    Public Function DisplayFormat() As String Implements IFormat.DisplayFormat
        ' Returns String.Empty rather than Nothing here, so callers can tell this case apart from
        ' every other type, which returns Nothing.
        If FormatType = BasicFormatTypes.TextWithoutFormat Then Return String.Empty
        Return Nothing
    End Function

    Public Function ToWebFormat() As ColumnFormatWeb Implements IFormat.ToWebFormat
        If Me.FormatType = BasicFormatTypes.Hyperlink Then
            Return New ColumnFormatWeb With {.ColumnFormatType = ColumnFormatType.Hyperlink}
        Else
            Return New ColumnFormatWeb With {.ColumnFormatType = ColumnFormatType.Text}
        End If
    End Function

    Public Function ToExcelFormat() As String Implements IFormat.ToExcelFormat
        Return ExcelGeneralFormat
    End Function

    Public Function ToDxFormat() As Dictionary(Of String, Object) Implements IFormat.ToDxFormat
        Return Nothing ' Este formato default en dx
    End Function
End Class
