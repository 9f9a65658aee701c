Namespace Global.Sydadex.Sql
    ''' <summary>An item of a SELECT list: its expression and its name.</summary>
    Public Class SelectColumn
        Implements ICronoColumn

        Public Property [Alias] As String Implements ISydadexColumn.Alias
        Public Property Expression As IExpression Implements ISydadexColumn.Expression
        ''' <summary>Anything but a plain column name.</summary>
        Public Property IsCalculated As Boolean Implements ISydadexColumn.IsCalculated
        Public Property Formato As String Implements ISydadexColumn.Formato

        Public Overrides Function ToString() As String
            Return If([Alias], Expression?.SydadexSql)
        End Function
    End Class
End Namespace
