Imports Sydadex.Sql

Partial Public Class SydadexExpression

    Public Function VariableName() As String Implements IExpression.VariableName
        Return ExtensionesDeIExpression.NameOfVariable(Me)
    End Function

    ''' <summary>
    ''' The catalog the expression reads (IExpression.Catalog): a predicate's own, otherwise the
    ''' catalog of its value; Nothing for an expression over no catalog.
    ''' </summary>
    Public ReadOnly Property ExpressionCatalog As ICatalog
        Get
            Return CType(Me, IExpression).Catalog
        End Get
    End Property

    Public Function ColumnName() As String Implements IExpression.ColumnName
        Return ExtensionesDeIExpression.NameOfColumn(Me)
    End Function

End Class
