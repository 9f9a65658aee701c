Imports ValmeZo
Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' The IExpression(Of T) of properties and CML attributes: an expression whose value is
    ''' converted to T. Built from its text; text of a String expression that is no expression
    ''' is taken as the text itself.
    ''' </summary>
    Public Class ExpressionOf(Of T)
        Implements IExpression(Of T)

        Public Sub New()
            Me.New(ExpressionNode.FromValue(Nothing))
        End Sub

        Public Sub New(expression As IExpression)
            _Expression = If(expression, ExpressionNode.FromValue(Nothing))
        End Sub

        Public Sub New(text As String)
            Try
                _Expression = ExpressionParser.Parse(text)
            Catch ex As SyntaxErrorException
                If GetType(T) IsNot GetType(String) Then Throw
                _Expression = ExpressionNode.FromValue(text)
            End Try
        End Sub

        Public ReadOnly Property Expression As IExpression Implements IExpressionOfValue.Expression

        Public ReadOnly Property ValueType As Type Implements IExpressionOfValue.ValueType
            Get
                Return GetType(T)
            End Get
        End Property

        Public Property Value As Object Implements IExpression.Value
            Get
                Return Expression.Value
            End Get
            Set(value As Object)
                Expression.Value = value
            End Set
        End Property

        Public Property Catalog As ICatalog Implements IExpression.Catalog
            Get
                Return Expression.Catalog
            End Get
            Set(value As ICatalog)
                Expression.Catalog = value
            End Set
        End Property

        Public Property FilterType As FilterType Implements IExpression.FilterType
            Get
                Return Expression.FilterType
            End Get
            Set(value As FilterType)
                Expression.FilterType = value
            End Set
        End Property

        Public ReadOnly Property WhereClause As ValmeZo.MultiPredicateBase Implements IExpression.WhereClause
            Get
                Return Expression.WhereClause
            End Get
        End Property

        Public Function SydadexSql() As String Implements ISydadexSql.SydadexSql
            Return Expression.SydadexSql
        End Function

        Public Function VariableName() As String Implements IExpression.VariableName
            Return Expression.VariableName
        End Function

        Public Function ColumnName() As String Implements IExpression.ColumnName
            Return Expression.ColumnName
        End Function

        Public Overrides Function ToString() As String
            Return SydadexSql()
        End Function
    End Class
End Namespace
