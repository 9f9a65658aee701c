' Gauge visual styles, each with a Language.Literals text key; Default, value 0, uses the same
' _Default key as AggregationTypes.
Imports Sydadex.Sql

Public Enum GaugeStyleTypes
    <Description(GetType(Language.Literals), "_Default")>
    [Default]
    <Description(GetType(Language.Literals), "CleanWhite")>
    CleanWhite
    <Description(GetType(Language.Literals), "Cosmic")>
    Cosmic
    ''' <summary>
    ''' Three member names differ from their keys: Smart uses Intelligent, Eco uses Echo and Future
    ''' uses Futuristic.
    ''' </summary>
    <Description(GetType(Language.Literals), "Intelligent")>
    Smart
    <Description(GetType(Language.Literals), "RedClock")>
    RedClock
    <Description(GetType(Language.Literals), "Progressive")>
    Progressive
    <Description(GetType(Language.Literals), "Echo")>
    Eco
    <Description(GetType(Language.Literals), "Futuristic")>
    Future
    <Description(GetType(Language.Literals), "Classic")>
    Classic
    <Description(GetType(Language.Literals), "IStyle")>
    IStyle
    <Description(GetType(Language.Literals), "YellowSubmarine")>
    YellowSubmarine
    <Description(GetType(Language.Literals), "MagicLight")>
    MagicLight
    <Description(GetType(Language.Literals), "FlatLight")>
    FlatLight
    <Description(GetType(Language.Literals), "FlatDark")>
    FlatDark
End Enum
