Imports Sydadex.Sql

Partial Public Module ExtensionesDeTiposOperador

    ''' <summary>The operators whose values are a sub-query.</summary>
    <Runtime.CompilerServices.Extension>
    Public Function EsSubConsulta(op As OperatorType) As Boolean
        ' Or evaluates all four comparisons, which is harmless for plain enum equalities. A new
        ' sub-query operator counts only once it is added here.
        Return op = OperatorType.InSubquery Or op = OperatorType.NotInSubquery Or op = OperatorType.InSub Or op = OperatorType.NotInSub
    End Function

    ''' <summary>The operators that take a whole list of values.</summary>
    <Runtime.CompilerServices.Extension>
    Public Function EsLista(op As OperatorType) As Boolean
        ' The Contains to NotEndsWith range depends on the declared order of OperatorType, so
        ' adding or moving an operator between those two changes this result.
        Return op = OperatorType.In Or op = OperatorType.NotIn Or op = OperatorType.IgualMultiple Or
            op = OperatorType.ExistInList Or op = OperatorType.BelonsTo Or op = OperatorType.DontExistInList Or op = OperatorType.NotBelonsTo Or
            (op >= OperatorType.Contains And op <= OperatorType.NotEndsWith)
    End Function

End Module
