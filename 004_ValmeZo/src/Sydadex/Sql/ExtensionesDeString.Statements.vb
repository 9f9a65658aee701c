Imports System.Runtime.CompilerServices

Namespace Global.Sydadex.Sql

    Partial Public Module ExtensionesDeString

        ''' <summary>
        ''' The statements as one expression (a query's SELECT becomes the query expression), to be
        ''' edited as an expression and read back as statements from its text.
        ''' </summary>
        <Extension>
        Public Function ToExpression(statements As IEnumerable(Of IStatement)) As IExpression
            If statements Is Nothing Then Return Nothing
            Return ToExpression(String.Join(Environment.NewLine, statements.Select(Function(s) s.CronoSql())))
        End Function

    End Module
End Namespace
