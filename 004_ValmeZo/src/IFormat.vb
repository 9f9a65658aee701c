''' <summary>
''' Renders one format for several targets: display text, web format, Excel format and a
''' name-to-value dictionary for Dx.
''' </summary>
Public Interface IFormat
    Function DisplayFormat() As String
    Function ToWebFormat() As ColumnFormatWeb
    Function ToExcelFormat() As String
    Function ToDxFormat() As Generic.Dictionary(Of String, Object)

End Interface
