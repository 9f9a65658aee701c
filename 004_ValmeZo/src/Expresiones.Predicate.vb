Imports Sydadex.Sql

Partial Public Class Expresiones

    ''' <summary>
    ''' The predicate compares with a sub-query (IN / NOT IN / IS IN a query), so its only value is
    ''' a Query.
    ''' </summary>
    Private ReadOnly Property PredicateOperatorIsQuery() As Boolean
        Get
            Return Me.Instruccion.Operator.EsSubConsulta()
        End Get
    End Property

End Class
