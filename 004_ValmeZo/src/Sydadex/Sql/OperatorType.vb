Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' Comparison operators of predicates. The numbers are those of the stored projects (see
    ''' OperatorTypeSerializer.TiposOperadorObosleto); the other names are synonyms, but each one the
    ''' filter screens list as a choice (PredicateOperators) has its own number, so it reads back as itself.
    ''' </summary>
    Public Enum OperatorType As Integer
        [Default] = 0
        None = 0
        Noop = 0
        Equal = 1
        Igual = 1
        [Equals] = 1
        NoDistinto = 1
        Distinct = 2
        Distinto = 2
        Different = 2
        NotEquals = 2
        Not_Equals = 2
        NoEquals = 2
        IgualMultiple = 3
        [In] = 5
        ContainInList = 5
        ExistInList = 36
        BelonsTo = 37
        NotIn = 6
        Not_In = 6
        NotInList = 6
        NotContainInList = 6
        DontExistInList = 38
        NotBelonsTo = 39
        LessThanExclusive = 7
        Less = 7
        Min = 35
        GreaterThanExclusive = 8
        Greater = 8
        Mayor = 33
        LessThan = 9
        LessThanOrEqual = 9
        MinEqual = 9
        GreaterThan = 10
        GreaterThanOrEqual = 10
        GreaterEqual = 10
        MayorEqual = 34
        Contains = 11
        Contain = 11
        NotContains = 12
        NotContain = 12
        StartsWith = 13
        NotStartsWith = 14
        EndsWith = 15
        NotEndsWith = 16
        Between = 17
        Entre = 17
        IsNull = 18
        EsNulo = 18
        IsNotNull = 19
        NoEsNulo = 19
        [Like] = 20
        NotLike = 21
        InSubquery = 22
        ExistSubquery = 22
        NotInSubquery = 23
        NotExistSubquery = 23
        InSub = 24
        NotInSub = 25
        That = 26
        ThatNot = 27
        Exists = 28
        Exist = 28
        NotExists = 29
        NotExist = 29
        IsNullOrEmpty = 30
        NoEstaRelleno = 30
        IsNotNullNiEmpty = 31
        [Or] = 32
    End Enum
End Namespace
