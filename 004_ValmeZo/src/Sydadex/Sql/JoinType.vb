Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Kind of join between two tables. The member name, split at its capitals and upper-cased,
    ''' gives the join keywords of the SQL.
    ''' </summary>
    Public Enum JoinType
        NoDefinido
        Inner
        Left_Outer_Join
        Right_Outer_Join
        Full_Outer_Join
        Cross_Join
    End Enum
End Namespace
