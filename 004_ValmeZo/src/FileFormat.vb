#If CRONOSQL OrElse CRONOWEB OrElse CRONONET OrElse CRONOCLI Then

''' <summary>
''' Types of presentation of the values in a graphic
''' </summary>
Public Enum FileFormat
#Region "Image"
    ''' <summary>
    ''' Bitmap
    ''' </summary>
    Bmp
    ''' <summary>
    ''' Metafile
    ''' </summary>
    Wmf
    ''' <summary>
    ''' Enhanced metafile
    ''' </summary>
    Emf
    ''' <summary>
    ''' Enhanced metafile (dual)
    ''' </summary>
    EmfPlus
    ''' <summary>
    ''' Enhanced metafile (dual high resolution)
    ''' </summary>
    EmfPlusOnly
    ''' <summary>
    ''' Enhanced metafile (high resolution)
    ''' </summary>
    EmfOnly
    ''' <summary>
    ''' Portable network graphics
    ''' </summary>
    Png
    ''' <summary>
    ''' Graphical Interchange Format
    ''' </summary>
    Gif
    ''' <summary>
    ''' Jpeg
    ''' </summary>
    Jpeg
    ''' <summary>
    ''' Tagged Image File Format
    ''' </summary>
    Tiff
    ''' <summary>
    ''' PNG as source to Excel
    ''' </summary>
    PngToXlsx
    ''' <summary>
    ''' Bitmap as source to Excel
    ''' </summary>
    BmpToXlsx
#End Region ' Image

#Region "Video"
    ''' <summary>
    ''' Members take implicit values in declaration order, so Mp4 comes one after BmpToXlsx.
    ''' Inserting or reordering a member anywhere above shifts the number of every later member.
    ''' Any format stored as a number would then read back as a different one. The whole enum
    ''' exists only when one of the SYDADEX compile constants is defined.
    ''' </summary>
    Mp4
    ''' <summary>
    ''' Mpeg has no explicit value either, so it is always one above Mp4.
    ''' </summary>
    Mpeg
#End Region ' Video

#Region "Audio"
    ''' <summary>
    ''' Mp3
    ''' </summary>
    Mp3
    ''' <summary>
    ''' Vorbis
    ''' </summary>
    Ogg
    ''' <summary>
    ''' Web media
    ''' </summary>
    Webm
    ''' <summary>
    ''' Waveform Audio File Format
    ''' </summary>
    Wav
#End Region ' Audio

#Region "Text"
    ''' <summary>
    ''' Plain text
    ''' </summary>
    Txt

    ''' <summary>
    ''' Html format
    ''' </summary>
    Html
    ''' <summary>
    ''' Json format
    ''' </summary>
    Json

#End Region ' Text

#Region "Tabular"
    ''' <summary>
    ''' Comma-separated values, text
    ''' </summary>
    Csv
    ''' <summary>
    ''' Comma-separated values, text. Only data.
    ''' </summary>
    CsvOnlyData

    ''' <summary>
    ''' Comma-separated values, text. Only header.
    ''' </summary>
    CsvOnlyHeader
    ''' <summary>
    ''' Excel 97-2003
    ''' </summary>
    Xls

    ''' <summary>
    ''' Excel 2007+
    ''' </summary>
    Xlsx
#End Region ' Tabular

#Region "Document"
    ''' <summary>
    ''' Word 97-2007
    ''' </summary>
    Doc
    ''' <summary>
    ''' Word 2007+
    ''' </summary>
    Docx
    ''' <summary>
    ''' Pdf
    ''' </summary>
    Pdf
    ''' <summary>
    ''' OpenOffice Text
    ''' </summary>
    Odt
#End Region ' Document

#Region "Compressed"
    ''' <summary>
    ''' I/O file zip compressed
    ''' </summary>
    Zip

#End Region ' Compressed

End Enum
#End If
