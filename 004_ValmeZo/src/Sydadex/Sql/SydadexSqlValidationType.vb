Namespace Global.Sydadex.Sql
    ''' <summary>What a text checked by CheckIsValidSydadexSql must be.</summary>
    Public Enum SydadexSqlValidationType
        ''' <summary>Any script: one or more statements.</summary>
        Statement
        ''' <summary>A single SELECT.</summary>
        [Select]
        ''' <summary>A single expression.</summary>
        Expression
    End Enum
End Namespace
