Namespace Global.Sydadex.Sql
    ''' <summary>
    ''' SQL `free text` (FreeSqlToSydadexSql): its T-SQL is the text between the backquotes, a
    ''' doubled backquote standing for one.
    ''' </summary>
    Public Class FreeSqlStatement
        Inherits ScriptNode

        Public Overrides Function Transpile(context As Object) As IEnumerable(Of String)
            Dim t = Text
            Dim open = t.IndexOf("`"c)
            Return {t.Substring(open + 1, t.LastIndexOf("`"c) - open - 1).Replace("``", "`")}
        End Function
    End Class
End Namespace
