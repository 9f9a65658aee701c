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

        ''' <summary>
        ''' The expression; Nothing when the value is a fixed one (ObjectValue). Setting an
        ''' expression drops the fixed value.
        ''' </summary>
        Public Property Expression As IExpression Implements IExpressionOfValue.Expression
            Get
                Return _Expression
            End Get
            Set(value As IExpression)
                _Expression = value
                If value IsNot Nothing Then _ObjectValue = Nothing
            End Set
        End Property
        Private _Expression As IExpression

        ''' <summary>
        ''' A fixed value held instead of an expression (the property editors keep a constant so,
        ''' with Expression Nothing); the members below then act on the constant of this value.
        ''' </summary>
        Public Property ObjectValue As Object Implements IExpressionOfValue.ObjectValue
            Get
                Return _ObjectValue
            End Get
            Set(value As Object)
                _ObjectValue = value
            End Set
        End Property
        Private _ObjectValue As Object

        ''' <summary>The expression, or the constant of ObjectValue when there is none.</summary>
        Private ReadOnly Property Actual As IExpression
            Get
                Return If(_Expression, ExpressionNode.FromValue(_ObjectValue))
            End Get
        End Property

        Public ReadOnly Property ValueType As Type Implements IExpressionOfValue.ValueType
            Get
                Return GetType(T)
            End Get
        End Property

        Public Property Value As Object Implements IExpression.Value
            Get
                Return Actual.Value
            End Get
            Set(value As Object)
                If _Expression Is Nothing Then _ObjectValue = value Else _Expression.Value = value
            End Set
        End Property

        Public Property Catalog As ICatalog Implements IExpression.Catalog
            Get
                Return _Expression?.Catalog
            End Get
            Set(value As ICatalog)
                If _Expression IsNot Nothing Then _Expression.Catalog = value
            End Set
        End Property

        Public Property FilterType As FilterType Implements IExpression.FilterType
            Get
                Return Actual.FilterType
            End Get
            Set(value As FilterType)
                If _Expression IsNot Nothing Then _Expression.FilterType = value
            End Set
        End Property

        Public ReadOnly Property WhereClause As ValmeZo.MultiPredicateBase Implements IExpression.WhereClause
            Get
                Return Actual.WhereClause
            End Get
        End Property

        Public Function SydadexSql() As String Implements ISydadexSql.SydadexSql
            Return Actual.SydadexSql
        End Function

        Public Function VariableName() As String Implements IExpression.VariableName
            Return Actual.VariableName
        End Function

        Public Function ColumnName() As String Implements IExpression.ColumnName
            Return Actual.ColumnName
        End Function

        Public Overrides Function ToString() As String
            Return SydadexSql()
        End Function
    End Class
End Namespace
