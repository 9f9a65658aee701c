' Classifies filter operators by how many operands they take and maps each one to an SQL text
' pattern and a localized description. In a pattern, {0} is the left operand, {1} the right
' operand and {2} the upper bound of BETWEEN.
Imports Sydadex.Sql

Partial Public Module ExtensionesDeTiposOperador

    <Runtime.CompilerServices.Extension>
    Public Function EsSimple(op As OperatorType) As Boolean
        ' Or does not short-circuit, but both sides are plain comparisons, so the result is the
        ' same as OrElse.
        Return op = OperatorType.Equal Or op = OperatorType.Distinct
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function EsEspecial(op As OperatorType) As Boolean
        ' Special operators are the THAT forms and the subquery forms, as reported by
        ' EsSubConsulta.
        Return op.EsQue Or op.EsSubConsulta
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function EsQue(op As OperatorType) As Boolean
        Return op = OperatorType.That Or op = OperatorType.ThatNot
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function EsEntre(op As OperatorType) As Boolean
        Return op = OperatorType.Between
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function EsSinInstrucciones(op As OperatorType) As Boolean
        ' These operators take no right-hand operand, and MinimoSubInstrucciones returns 0 for
        ' them.
        Return op = OperatorType.IsNull Or op = OperatorType.IsNotNull Or op = OperatorType.None
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function TieneMaximoDeInstrucciones(op As OperatorType) As Boolean
        ' This is exactly the negation of EsLista, so the two can never disagree.
        Return Not EsLista(op)
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function MinimoSubInstrucciones(op As OperatorType) As Integer
        ' Between is tested first because it needs two bounds. For example, Between gives 2,
        ' IsNull gives 0, and Equal gives 1.
        If op.EsEntre Then Return 2
        If op.EsSinInstrucciones Then Return 0
        Return 1
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function Pattern(op As OperatorType) As String
        Select Case op
            Case OperatorType.Distinct
                Return "{0} <> {1}"

            Case OperatorType.Equal
                Return "{0} = {1}"

            ' GreaterThan is inclusive (>=) and pairs with MayorEqual, while GreaterThanExclusive
            ' pairs with Mayor for a strict >.
            Case OperatorType.GreaterThan, OperatorType.MayorEqual
                Return "{0} >= {1}"

            Case OperatorType.GreaterThanExclusive, OperatorType.Mayor
                Return "{0} > {1}"

            ' LessThan is likewise inclusive (<=), while LessThanExclusive and Min give a strict
            ' <.
            Case OperatorType.LessThan
                Return "{0} <= {1}"

            Case OperatorType.LessThanExclusive, OperatorType.Min
                Return "{0} < {1}"

            Case OperatorType.Like
                Return "{0} LIKE {1}"

            Case OperatorType.NotLike
                Return "NOT {0} LIKE {1}"

            Case OperatorType.IsNotNull
                Return "{0} IS NOT NULL"

            Case OperatorType.IsNull
                Return "{0} IS NULL"

            ' The empty value of the designer (DBNull): null or empty, written over the value as
            ' text so it also reads on number and date items.
            Case OperatorType.IsNullOrEmpty
                Return "({0} IS NULL OR CONCAT({0}, '') = '')"

            Case OperatorType.IsNotNullNiEmpty
                ' This is the negation of the pattern above: a value that is neither null nor
                ' empty once read as text.
                Return "({0} IS NOT NULL AND CONCAT({0}, '') <> '')"

            ' The list forms and the subquery forms share one IN pattern, so {1} holds either a
            ' value list or a subquery text.
            Case OperatorType.In, OperatorType.InSubquery, OperatorType.ExistInList, OperatorType.BelonsTo
                Return "{0} IN ({1})"

            Case OperatorType.NotIn, OperatorType.NotInSubquery, OperatorType.DontExistInList, OperatorType.NotBelonsTo
                Return "NOT {0} IN ({1})"

            Case OperatorType.Between
                Return "{0} BETWEEN {1} AND {2}"

            Case OperatorType.That
                Return "{0} THAT ({1})"

            Case OperatorType.ThatNot
                Return "NOT {0} THAT ({1})"

            Case OperatorType.Contains
                Return "{0} CONTAINS ({1})"

            Case OperatorType.NotContains
                Return "NOT {0} CONTAINS ({1})"

            Case OperatorType.StartsWith
                Return "{0} STARTS WITH ({1})"

            Case OperatorType.NotStartsWith
                Return "NOT {0} STARTS WITH ({1})"

            Case OperatorType.EndsWith
                Return "{0} ENDS WITH ({1})"

            Case OperatorType.NotEndsWith
                Return "NOT {0} ENDS WITH ({1})"

            ' InSub and NotInSub have no left operand, so their subquery goes in {0}.
            Case OperatorType.InSub
                Return "IS IN ({0})"

            Case OperatorType.NotInSub
                Return "IS NOT IN ({0})"

            Case OperatorType.None
                ' None passes the operand through unchanged.
                Return "{0}"

            Case Else
                ' Any operator without a case throws, so each new OperatorType member needs a
                ' pattern here.
                Throw New NotImplementedException
        End Select
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function Description(op As OperatorType) As String
        ' The grouping here mirrors Pattern, so operators that share SQL also share a description.
        ' InSub joins InSubquery here, even though Pattern gives it its own text.
        Select Case op
            Case OperatorType.Equal
                Return Language.Literals.Equal

            Case OperatorType.In, OperatorType.ExistInList, OperatorType.BelonsTo
                Return Language.Literals.InTheList

            Case OperatorType.Distinct
                Return Language.Literals.Distinct

            Case OperatorType.NotIn, OperatorType.DontExistInList, OperatorType.NotBelonsTo
                Return Language.Literals.OutOfTheList

            Case OperatorType.LessThanExclusive, OperatorType.Min
                Return Language.Literals.LessThan

            Case OperatorType.GreaterThanExclusive, OperatorType.Mayor
                Return Language.Literals.GreaterThan

            Case OperatorType.LessThan
                Return Language.Literals.LessThanOrEqualTo

            Case OperatorType.GreaterThan, OperatorType.MayorEqual
                Return Language.Literals.GreaterThanOrEqualTo

            Case OperatorType.Between
                Return Language.Literals.Between

            Case OperatorType.Contains
                Return Language.Literals.Contains

            Case OperatorType.NotContains
                Return Language.Literals.NotContains

            Case OperatorType.StartsWith
                Return Language.Literals.StartsWith

            Case OperatorType.NotStartsWith
                Return Language.Literals.NotStartsWith

            Case OperatorType.EndsWith
                Return Language.Literals.EndsWith

            Case OperatorType.NotEndsWith
                Return Language.Literals.NotEndsWith

            Case OperatorType.Like
                Return Language.Literals.LikePattern

            Case OperatorType.NotLike
                Return Language.Literals.NotLikePattern

            Case OperatorType.IsNull
                Return Language.Literals.IsNull

            Case OperatorType.IsNotNull
                Return Language.Literals.IsNotNull

            Case OperatorType.That
                Return Language.Literals.That

            Case OperatorType.ThatNot
                Return Language.Literals.ThatNot

            Case OperatorType.InSubquery, OperatorType.InSub
                Return Language.Literals.InTheSubquery

            Case OperatorType.NotInSubquery, OperatorType.NotInSub
                Return Language.Literals.OutsideTheSubquery

            Case Else
                ' Unlike Pattern, an unlisted operator does not throw; it falls back to its enum
                ' name. IsNullOrEmpty and IsNotNullNiEmpty are among the operators that take this
                ' path.
                Return op.ToString
        End Select
    End Function

End Module
