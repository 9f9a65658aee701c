Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' A named value given to a script or a query: @Name = expression.
    ''' </summary>
    Public Interface ISqlVariable
        Property Name As String
        Property Expression As IExpression
        ''' <summary>SQL type name of the value (int, nvarchar, date ...), when known.</summary>
        Property DataType As String
        ''' <summary>The value is a list (for IN).</summary>
        Property IsArray As Boolean
    End Interface
End Namespace
