''' <summary>
''' Custom SQL functions, each with a call pattern whose {0} and {1} mark the arguments;
''' countdistinct alone takes two.
''' </summary>
Public Enum CustomSqlFunctions

    <Pattern("count({0})")>
    count

    <Pattern("countdistinct({0},{1})")>
    countdistinct

    <Pattern("divide({0},1000)")>
    divide1000

    <Pattern("divide({0},1000000)")>
    divide1000000

    <Pattern("year({0})")>
    year

    <Pattern("month({0})")>
    month

End Enum
