Namespace Global.Crono.Sql
    ''' <summary>
    ''' The old module name of the Sydadex.Sql text readers, for callers that name it.
    ''' </summary>
    Public Module ExtensionesDeString
        Public Function ToExpressionDictionary(text As String) As Sydadex.Sql.ExpressionDictionary
            Return Sydadex.Sql.ExtensionesDeString.ToExpressionDictionary(text)
        End Function
    End Module
End Namespace
