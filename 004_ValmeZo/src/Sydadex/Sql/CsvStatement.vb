Namespace Global.Sydadex.Sql
    ''' <summary>CSV 'file' [SEPARATOR ';'] SELECT ...: the rows written to a CSV file.</summary>
    Public Class CsvStatement
        Inherits QueryCommandStatement

        Public ReadOnly Property File As String
            Get
                ' The first option word is the file; the result is Nothing when there are no
                ' option words.
                Return OptionWords.FirstOrDefault
            End Get
        End Property

        Public ReadOnly Property Separator As Char
            Get
                ' Only the first character of the word after SEPARATOR counts. With no SEPARATOR,
                ' or an empty word after it, the separator is a comma.
                Dim w = OptionWords()
                Dim i = w.FindIndex(Function(x) x.Equals("SEPARATOR", StringComparison.OrdinalIgnoreCase))
                If i >= 0 AndAlso i + 1 < w.Count AndAlso w(i + 1).Length > 0 Then Return w(i + 1)(0)
                Return ","c
            End Get
        End Property
    End Class
End Namespace
