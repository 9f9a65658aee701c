Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A named value for ISqlVariable whose Expression holds its value; DataType and IsArray are
    ''' set only through their properties.
    ''' </summary>
    Public Class SqlVariable
        Implements ISqlVariable

        Public Sub New()
        End Sub

        Public Sub New(name As String, expression As IExpression)
            Me.Name = name
            Me.Expression = expression
        End Sub

        ''' <summary>
        ''' Plain values become an expression through the same AsExpression call
        ''' SydadexConvert.CreateExpression uses.
        ''' </summary>
        Public Sub New(name As String, value As Object)
            Me.Name = name
            Me.Expression = ExtensionesDeIExpression.AsExpression(value)
        End Sub

        Public Property Name As String Implements ISqlVariable.Name
        Public Property Expression As IExpression Implements ISqlVariable.Expression
        Public Property DataType As String Implements ISqlVariable.DataType
        Public Property IsArray As Boolean Implements ISqlVariable.IsArray

        Public Overrides Function ToString() As String
            ' With no Expression the right side is left empty, e.g. "@x = ".
            Return $"{Name} = {Expression?.SydadexSql}"
        End Function
    End Class
End Namespace
