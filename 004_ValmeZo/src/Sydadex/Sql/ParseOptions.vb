Namespace Global.Sydadex.Sql
    Public Class ParseOptions
        Implements IParseOptions

        ''' <summary>
        ''' Variables starts as an empty list and cross joins start allowed; SqlDialect keeps its
        ''' enum default until a caller sets it.
        ''' </summary>
        Public Property Variables As IEnumerable(Of ISqlVariable) = New List(Of ISqlVariable) Implements IParseOptions.Variables
        Public Property AllowCrossJoins As Boolean = True Implements IParseOptions.AllowCrossJoins
        Public Property SqlDialect As SqlDialect Implements IParseOptions.SqlDialect
    End Class
End Namespace
