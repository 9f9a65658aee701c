' Lists the operators for a calculated column built from two operands. Each member carries a
' Pattern whose composite placeholders {0} and {1} stand for the operands. Each also carries a
' description, either fixed text or a key into Language.Literals.
Imports ValmeZo
Imports Crono.Sql

Namespace Reports
    Public Enum OperadoresColumnaCalculada

        <Pattern("addition({0}, {1})")>
        <NonTranslatableDescription("a+b")>
        Suma

        <Pattern("substraction({0}, {1})")>
        <NonTranslatableDescription("a-b")>
        Resta

        <Pattern("pct({0}, {1})")>
        <Description(GetType(Language.Literals), "AMinusBDividedBPercentageBetweenParentheses")>
        RestaPorcenjae

        <Pattern("{0}*{1}")>
        <NonTranslatableDescription("a*b")>
        Multiplicacion

        ''' <summary>
        ''' DivisionRatio and DivisionPorcentaje share this pattern and differ only in description,
        ''' so the pattern alone cannot tell them apart.
        ''' </summary>
        <Pattern("divide({0}, {1})")>
        <Description(GetType(Language.Literals), "ADivideBRatioBetweenParentheses")>
        DivisionRatio

        <Pattern("divide({0}, {1})")>
        <Description(GetType(Language.Literals), "ADivideBPercentageBetweenParentheses")>
        DivisionPorcentaje

        <Pattern("pctvariance({0}, {1})")>
        <Description(GetType(Language.Literals), "PercentageVariationOfAVsB")>
        Variacion

        <Pattern("margin({0}, {1})")>
        <Description(GetType(Language.Literals), "PercentageSalesMarginAVsCostB")>
        Margen

    End Enum

End Namespace
