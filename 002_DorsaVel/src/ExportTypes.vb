' Export targets. Six members carry a lowercase file-extension description, and Excel's is xlsx.
' PrintPreview and Image carry none.
Imports ValmeZo

Public Enum ExportTypes

    PrintPreview

    <NonTranslatableDescription("pdf")>
    PDF

    <NonTranslatableDescription("rtf")>
    RTF

    <NonTranslatableDescription("csv")>
    CSV

    <NonTranslatableDescription("html")>
    HTML

    <NonTranslatableDescription("xlsx")>
    Excel

    Image

    <NonTranslatableDescription("xps")>
    XPS

End Enum
