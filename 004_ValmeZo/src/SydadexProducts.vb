' Products with fixed display names; None, value 0, and the last three members have no
' description.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Enum SydadexProducts
    None
    ''' <summary>
    ''' Display names don't always follow member names: TelviZo shows as Sydadex ETL and SydadexErp
    ''' as Sydadex Oblavan.
    ''' </summary>
    <Description("Sydadex ETL")>
    TelviZo
    <Description("Sydadex Analysis")>
    SydadexAnalysis
    <Description("Sydadex Metadata")>
    SydadexMetadata
    <Description("Sydadex Console")>
    SydadexConsole
    <Description("Sydadex Excel")>
    SydadexExcel
    <Description("Sydadex Reporting")>
    SydadexReporting
    <Description("Sydadex Administrator")>
    SydadexAdministrator
    <Description("Sydadex Oblavan")>
    SydadexErp
    <Description("Sydadex Jobs")>
    SydadexJobs
    <Description("Sydadex Server")>
    SydadexServer
    <Description("Calendas")>
    SydadexCalendas
    <Description("Sydadex Beta")>
    Beta
    ''' <summary>
    ''' Products of the older list (CronoProducts) that the code still names.
    ''' </summary>
    CronoDashboard
    CronoQuery
    Limitador
End Enum
