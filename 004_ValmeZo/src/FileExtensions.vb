' File types, each pairing a caption (a Language.Literals key or fixed text) with one or more
' wildcard patterns joined by |. Most members are named after their extension, but EtlFiles and
' ImageFiles group several, and patterns overlap, so one file name can fit more than one member.
' Unknown and Empty carry no pattern at all.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

''' <summary>
''' sql is value 0, so an unset FileExtensions value is sql, not Unknown or Empty.
''' </summary>
Public Enum FileExtensions
    <ExtensionDescription(GetType(Language.Literals), "SqlFiles", "*.sql")>
    sql
    ''' <summary>
    ''' tmp matches only names ending in .sql.tmp, such as x.sql.tmp, and not a plain x.tmp.
    ''' </summary>
    <ExtensionDescription(GetType(Language.Literals), "TmpFiles", "*.sql.tmp")>
    tmp
    ''' <summary>
    ''' batch and schedule both end in .sql, so x.batch.sql fits both *.batch.sql and the plain
    ''' *.sql of sql.
    ''' </summary>
    <ExtensionDescription(GetType(Language.Literals), "BatchFiles", "*.batch.sql")>
    batch
    <ExtensionDescription(GetType(Language.Literals), "ScheduleFiles", "*.schedule.sql")>
    schedule
    ''' <summary>
    ''' EtlFiles joins six patterns: sql, cxml, metadata, job, wf and md files, and each of these
    ''' also has its own member.
    ''' </summary>
    <ExtensionDescription(GetType(Language.Literals), "EtlFiles", "*.sql|*.cxml|*.metadata|*.job|*.wf|*.md")>
    EtlFiles
    <ExtensionDescription(GetType(Language.Literals), "ExecutableFiles", "*.exe")>
    exe
    ''' <summary>
    ''' HTML gets a fixed caption instead of a Language.Literals key, as do md, pdf and several
    ''' members below.
    ''' </summary>
    <ExtensionDescription("HTML", "*.html|*.htm")>
    html
    <ExtensionDescription(GetType(Language.Literals), "Action", "*.action.sql")>
    action
    <ExtensionDescription("Markdown", "*.md|*.markdown")>
    md
    <ExtensionDescription("PDF", "*.pdf")>
    pdf
    <ExtensionDescription(GetType(Language.Literals), "TelviZoProject", "*.etlproj")>
    etlproj
    <ExtensionDescription(GetType(Language.Literals), "Configuration", "*.config")>
    config
    ''' <summary>
    ''' txt also takes *.csv, so a .csv file fits both txt and csv.
    ''' </summary>
    <ExtensionDescription(GetType(Language.Literals), "TextFile", "*.txt|*.csv")>
    txt
    <ExtensionDescription(GetType(Language.Literals), "Catalog", "*.metadata")>
    metadata
    <ExtensionDescription(GetType(Language.Literals), "Report", "*.rep")>
    rep
    <ExtensionDescription(GetType(Language.Literals), "WebReport", "*.report")>
    WebReport
    <ExtensionDescription("CSHTML", "*.cshtml")>
    cshtml

    <ExtensionDescription("XML", "*.xml")>
    xml
    <ExtensionDescription("JSON", "*.json")>
    json

    <ExtensionDescription("CXML", "*.cxml")>
    cxml
    <ExtensionDescription(GetType(Language.Literals), "UserData", "*.userdata")>
    userdata
    <ExtensionDescription(GetType(Language.Literals), "RtfFormat", "*.rtf")>
    rtf
    ''' <summary>
    ''' ImageFiles repeats, in one list, the patterns that png, jpeg, bmp, tiff and emf hold
    ''' separately below.
    ''' </summary>
    <ExtensionDescription(GetType(Language.Literals), "ImageFiles", "*.png|*.jpeg|*.jpg|*.jpe|*.bmp|*.tiff|*.tif|*.emf")>
    ImageFiles
    <ExtensionDescription(GetType(Language.Literals), "PngImage", "*.png")>
    png
    <ExtensionDescription(GetType(Language.Literals), "JpegImage", "*.jpeg|*.jpg|*.jpe")>
    jpeg
    <ExtensionDescription(GetType(Language.Literals), "BmpImage", "*.bmp")>
    bmp
    <ExtensionDescription(GetType(Language.Literals), "TIFFImage", "*.tiff|*.tif")>
    tiff
    <ExtensionDescription(GetType(Language.Literals), "EmfImage", "*.emf")>
    emf
    <ExtensionDescription(GetType(Language.Literals), "Job", "*.job")>
    job
    <ExtensionDescription(GetType(Language.Literals), "Flujos de carga", "*.wf")>
    wf
    <ExtensionDescription(GetType(Language.Literals), "Job", "*.endpoint")>
    endpoint
    <ExtensionDescription(GetType(Language.Literals), "LocalCube", "*.cube")>
    cube
    <ExtensionDescription("Zip", "*.zip|*.zipx")>
    zip
    <ExtensionDescription("Backup", "*.bak")>
    bak
    <ExtensionDescription("Microsoft Excel", "*.xlsx")>
    xlsx
    <ExtensionDescription(GetType(Language.Literals), "CsvFiles", "*.csv")>
    csv
    <ExtensionDescription("ShapeFiles", "*.shp")>
    shp
    <ExtensionDescription(GetType(Language.Literals), "XpsFiles", "*.xps")>
    xps
    <ExtensionDescription(GetType(Language.Literals), "TestsResults", "*.trx")>
    trx
    <ExtensionDescription(GetType(Language.Literals), "PrintableReport", "*.prn")>
    prn
    <ExtensionDescription("Nuget Package", "*.nupkg")>
    nupkg
    <ExtensionDescription("TypeScript", "*.ts")>
    ts
    <ExtensionDescription("C#", "*.cs")>
    cs
    <ExtensionDescription("Visual Basic", "*.vb")>
    vb
    <ExtensionDescription("Command", "*.cmd")>
    cmd
    <ExtensionDescription("Batch", "*.bat")>
    bat
    ''' <summary>
    ''' all matches any file name through *.*.
    ''' </summary>
    <ExtensionDescription(GetType(Language.Literals), "All", "*.*")>
    all
    ''' <summary>
    ''' Unknown has no ExtensionDescription, so it has neither a caption nor a pattern.
    ''' </summary>
    Unknown
    ''' <summary>
    ''' A wrapped script: the extension before .fw (x.sql.fw) says what it holds.
    ''' </summary>
    <ExtensionDescription("Framework", "*.fw")>
    fw
    <ExtensionDescription("SDL", "*.sdl")>
    sdl
    ''' <summary>
    ''' A serialized data model (a bulk importation model) shown by the data model diagram.
    ''' </summary>
    <ExtensionDescription("Data model", "*.model")>
    DralaZaModel
    ''' <summary>
    ''' No extension: a file dialog without a default extension.
    ''' </summary>
    Empty
    <ExtensionDescription("BACO", "*.baco")>
    BACO
    <ExtensionDescription("CCO", "*.cco")>
    CCO
End Enum
