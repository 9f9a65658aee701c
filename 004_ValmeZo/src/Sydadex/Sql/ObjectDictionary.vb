Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' A JSON object read as name/value pairs: nested objects are ObjectDictionary too, arrays
    ''' are lists and scalars are .NET values.
    ''' </summary>
    Public Class ObjectDictionary
        Inherits StringDictionary(Of Object)

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(items As IDictionary(Of String, Object))
            MyBase.New(items)
        End Sub

    End Class

End Namespace
