' Predicate editor views, built only when Sql is defined, with Auto first.
#If Sql Then
Public Enum PredicateEditView
    Auto
    SimpleSelection
    MultipleSelection
    AdvancedOperators
    Subquery
    AdvancedFormula
End Enum
#End If
