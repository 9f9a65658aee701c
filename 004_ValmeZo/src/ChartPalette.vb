Imports Sydadex.Sql

Public Enum ChartPalette
    ''' <summary>
    ''' The description here is a null String, so unlike every other member Default has no
    ''' description text of its own.
    ''' </summary>
    <Description(CType(Nothing, String))>
    [Default]
    <Description("Chameleon")>
    Chameleon
    <Description("DX Charts")>
    DXCharts
    <Description("In a Fog")>
    InaFog
    <Description("Nature Colors")>
    NatureColors
    <Description("Northern Lights")>
    NorthernLights
    <Description("Office")>
    Office
    <Description("Pastel Kit")>
    PastelKit
    <Description("Terracotta Pie")>
    TerracottaPie
    <Description("The Trees")>
    TheTrees
    <Description("Office 2013")>
    Office2013
    <Description("Blue Warm")>
    BlueWarm
    <Description("Blue")>
    Blue
    <Description("Blue II")>
    BlueII
    <Description("Blue Green")>
    BlueGreen
    <Description("Green")>
    Green
    <Description("Green Yellow")>
    GreenYellow
    <Description("Yellow")>
    Yellow
    <Description("Yellow Orange")>
    YellowOrange
    <Description("Orange")>
    Orange
    <Description("Orange Red")>
    OrangeRed
    <Description("Red Orange")>
    RedOrange
    <Description("Red")>
    Red
    <Description("Red Violet")>
    RedViolet
    <Description("Violet")>
    Violet
    <Description("Violet II")>
    VioletII
    <Description("Marquee")>
    Marquee
    <Description("Slipstream")>
    Slipstream
End Enum
