' Lists operations that produce a computed expression. Each has a Pattern text in which {0} and
' {1} mark where the operands go, and most also have a description that is either a Literals key
' or fixed text. The enum exists only when Sql is defined. Members are numbered implicitly in
' declaration order.
Imports ValmeZo.Language
Imports Sydadex.Sql

#If Sql Then

''' <summary>
''' Operations that are need a custom name
''' </summary>
Public Enum OperationsWithCustomName

#Region "Special"
    ''' <summary>
    ''' Arithmetic members display as the operator between their operands, so Addition of a and b
    ''' reads a+b, and that text is not translated.
    ''' </summary>
    <Pattern("addition({0},{1})")>
    <NonTranslatableDescriptionAttribute("{0}+{1}")>
    Addition

    <Pattern("substraction({0},{1})")>
    <NonTranslatableDescriptionAttribute("{0}-{1}")>
    Substraction

    ''' <summary>
    ''' Variation's pattern is pctvariance, while its description comes from a translated key.
    ''' </summary>
    <Pattern("pctvariance({0},{1})")>
    <DescriptionAttribute(GetType(Literals), "VarDotParameterVsParameter")>
    Variation

    <Pattern("divide({0},{1})")>
    <NonTranslatableDescriptionAttribute("{0}/{1}")>
    Divide

    <Pattern("margin({0},{1})")>
    <DescriptionAttribute(GetType(Literals), "Margin")>
    Margin
#End Region

#Region "Time"

    <Pattern("year({0})")>
    <DescriptionAttribute(GetType(Literals), "YearOfParameter")>
    Year

    <Pattern("month({0})")>
    <DescriptionAttribute(GetType(Literals), "MonthOfParameter")>
    Month

#End Region

    ''' <summary>
    ''' CountDistinct puts DISTINCT inside count, and Count below does not.
    ''' </summary>
    <Pattern("count(DISTINCT {0})")>
    <DescriptionAttribute(GetType(Literals), "NumberOfParameter")>
    CountDistinct

    <Pattern("count({0})")>
    <DescriptionAttribute(GetType(Literals), "ParameterCount")>
    Count
#Region "Rankings"
    ''' <summary>
    ''' All four ranking members share the description Ranking, so only the pattern tells them
    ''' apart. Each Desc form orders by the operand DESC.
    ''' </summary>
    <Pattern("pctrank(ORDER BY {0} DESC)")>
    <NonTranslatableDescriptionAttribute("Ranking")>
    RankingPercentageDesc

    <Pattern("pctrank(ORDER BY {0})")>
    <NonTranslatableDescriptionAttribute("Ranking")>
    RankingPercentage

    <Pattern("rank(ORDER BY {0} DESC)")>
    <NonTranslatableDescriptionAttribute("Ranking")>
    RankingDesc

    <Pattern("rank(ORDER BY {0})")>
    <NonTranslatableDescriptionAttribute("Ranking")>
    Ranking

    ''' <summary>
    ''' ABC members group values with quantile(3 ...) ordered by the operand, descending for
    ''' RankingAbcDesc.
    ''' </summary>
    <Pattern("abc(quantile(3 ORDER BY {0} DESC))")>
    <NonTranslatableDescriptionAttribute("ABC")>
    RankingAbcDesc

    <Pattern("abc(quantile(3 ORDER BY {0}))")>
    <NonTranslatableDescriptionAttribute("ABC")>
    RankingAbc

#End Region

#Region "Accumulated"
    ''' <summary>
    ''' In accumulated members, {0} is the value summed and {1} is the ordering expression, and all
    ''' four share one description key.
    ''' </summary>
    <Pattern("runningpct({0} ORDER BY {1} DESC)")>
    <DescriptionAttribute(GetType(Literals), "ParameterAccumulated")>
    AcumulatedSumPercentageDesc

    <Pattern("runningpct({0} ORDER BY {1})")>
    <DescriptionAttribute(GetType(Literals), "ParameterAccumulated")>
    AcumulatedSumPercentage


    <Pattern("runningsum({0} ORDER BY {1} DESC)")>
    <DescriptionAttribute(GetType(Literals), "ParameterAccumulated")>
    AcumulatedSumDesc

    <Pattern("runningsum({0} ORDER BY {1})")>
    <DescriptionAttribute(GetType(Literals), "ParameterAccumulated")>
    AcumulatedSum
#End Region

#Region "Functions"
    ''' <summary>
    ''' Functions of one or two arguments; the description names the result, so Property(a,b)
    ''' is named "Property(a: b)".
    ''' </summary>
    <Pattern("CredentialsOf({0})")>
    [CredentialsOf]
    <Pattern("Property({0},{1})")>
    <NonTranslatableDescriptionAttribute("Property({0}: {1})")>
    [Property]
    ''' <summary>
    ''' Avg through DictionaryOf, like CredentialsOf above, have a Pattern but no description
    ''' attribute.
    ''' </summary>
    <Pattern("Avg({0})")>
    [Avg]
    <Pattern("Min({0})")>
    [Min]
    <Pattern("Max({0})")>
    [Max]
    <Pattern("First({0})")>
    [First]
    <Pattern("Last({0})")>
    [Last]
    <Pattern("ValueOf({0})")>
    [ValueOf]
    <Pattern("NameOf({0})")>
    [NameOf]
    <Pattern("CatalogOf({0})")>
    [CatalogOf]
    <Pattern("DictionaryOf({0})")>
    [DictionaryOf]
#End Region
End Enum
#End If
