Public Enum SheetFilterMode
    ''' <summary>
    ''' Global is bracketed because it is a Visual Basic keyword.
    ''' </summary>
    [Global]
    NotGlobal
    ''' <summary>
    ''' Name of Global as the filters of the panels read it: every sheet.
    ''' </summary>
    AllSheets = [Global]
    ''' <summary>
    ''' Name of NotGlobal as the desktop filter commands read it: only the sheets listed in
    ''' SheetsFiltered.
    ''' </summary>
    Panel = NotGlobal
End Enum
