' Two aggregation enums whose member values don't line up. AggregationFunction starts at Sum = 0.
' AggregationTypes puts Default and None first, so its Sum is 2, and it swaps Min and Max, which
' makes Min 3 and Max 4 there against Max 2 and Min 3 in AggregationFunction.
Imports Sydadex.Sql

Public Enum AggregationFunction
    Sum
    Avg
    Max
    Min
    Count
End Enum

Public Enum AggregationTypes
    <Description(GetType(Language.Literals), "_Default")>
    [Default]
    <Description(GetType(Language.Literals), "None")>
    None
    <Description(GetType(Language.Literals), "Sum")>
    Sum
    <Description(GetType(Language.Literals), "Minimum")>
    Min
    <Description(GetType(Language.Literals), "Maximum")>
    Max
    <Description(GetType(Language.Literals), "Average")>
    Avg
    <Description(GetType(Language.Literals), "Count")>
    Count
End Enum
