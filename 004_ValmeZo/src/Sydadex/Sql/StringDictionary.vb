Namespace Global.Sydadex.Sql

    ''' <summary>
    ''' Dictionary keyed by text, where the keys ignore case ("Data" and "DATA" are one key), as
    ''' names are in SQL and in the scripts.
    ''' </summary>
    Public Class StringDictionary(Of T)
        Inherits Dictionary(Of String, T)

        Public Sub New()
            MyBase.New(StringComparer.OrdinalIgnoreCase)
        End Sub

        Public Sub New(items As IDictionary(Of String, T))
            MyBase.New(StringComparer.OrdinalIgnoreCase)
            If items Is Nothing Then Return
            For Each pair In items
                Me(pair.Key) = pair.Value
            Next
        End Sub

        Public Sub New(items As IEnumerable(Of KeyValuePair(Of String, T)))
            MyBase.New(StringComparer.OrdinalIgnoreCase)
            If items Is Nothing Then Return
            For Each pair In items
                Me(pair.Key) = pair.Value
            Next
        End Sub

        ''' <summary>
        ''' Sets the value of the key, adding the key when it is not there.
        ''' </summary>
        Public Sub AddOrUpdate(key As String, value As T)
            Me(key) = value
        End Sub

        ''' <summary>
        ''' Adds the value only when the key is not there yet.
        ''' </summary>
        Public Sub AddIfNotExists(key As String, value As T)
            If Not ContainsKey(key) Then Add(key, value)
        End Sub

        ''' <summary>
        ''' The value of the key; when it is not there, the function gives it and it is kept.
        ''' </summary>
        Public Function GetOrAdd(key As String, valueFactory As Func(Of T)) As T
            Dim value As T = Nothing
            If TryGetValue(key, value) Then Return value
            value = valueFactory()
            Me(key) = value
            Return value
        End Function

    End Class

End Namespace
