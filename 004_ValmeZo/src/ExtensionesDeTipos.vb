Imports Sydadex.Sql

''' <summary>
''' Each kind has an explicit number, so reordering members keeps every kind's value.
''' </summary>
Public Enum SydadexXmlChartType
    Bars = 0
    HoritzontalBars = 1
    Lines = 2
    Pie = 3
    Areas = 4
    CurvedLines = 5
    Points = 6
    Bubbles = 7
    Gauges = 8
End Enum

''' <summary>
''' Description holds the content type for the extension. Several extensions share one type, such as
''' txt/text, jpg/jpeg, xls/xlsx and zip/zipx.
''' </summary>
Public Enum MimeType
    ''' <summary>
    ''' Listed first, so unknown is the enum's default value, 0.
    ''' </summary>
    <Description("application/unknown")> unknown
    <Description("text/plain")> text
    <Description("text/plain")> txt
    <Description("application/msword")> doc
    <Description("text/js")> js
    <Description("text/css")> css
    <Description("text/html")> html
    <Description("image/jpeg")> jpeg
    <Description("image/jpeg")> jpg
    <Description("application/vnd.ms-xpsdocument")> xps
    <Description("application/vnd.ms-excel")> xls
    <Description("application/vnd.ms-excel")> xlsx
    <Description("application/zip")> zip
    <Description("application/zip")> zipx
    <Description("application/xml")> xml
    <Description("application/pdf")> pdf
    <Description("application/json")> json
    <Description("application/octet-stream")> stream
    <Description("image/png")> png
    <Description("image/x-icon")> ico
    ''' <summary>
    ''' Content kinds named after the media type rather than an extension. A type shared with an
    ''' extension member above resolves to that member when read back from a content type.
    ''' </summary>
    <Description("application/json")> ApplicationJson
    <Description("application/json")> JsonUtf8
    <Description("text/plain")> TextPlain
    <Description("text/html")> TextHtml
    <Description("text/css")> TextCss
    <Description("text/javascript")> TextJavaScript
    <Description("application/octet-stream")> OctetStream
    <Description("application/xml")> SydadexXml
    ''' <summary>
    ''' No content type; the only member without a description.
    ''' </summary>
    none
End Enum
