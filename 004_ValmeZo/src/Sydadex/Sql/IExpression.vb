Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' An expression of the script language. The analysis members (IsConstant, IsPredicate,
    ''' Evaluate, Simplify ...) are extensions in ExtensionesDeIExpression, so that every
    ''' implementation only supplies these.
    ''' </summary>
    Public Interface IExpression
        Inherits ISydadexSql
        Property Value As Object
        Property Catalog As ICatalog
        Property FilterType As FilterType
        ReadOnly Property WhereClause As MultiPredicateBase
        ''' <summary>The name of @name (or of a bare single name), else Nothing.</summary>
        Function VariableName() As String
        ''' <summary>The column name written (column, table.column ...), else Nothing.</summary>
        Function ColumnName() As String
    End Interface
End Namespace
