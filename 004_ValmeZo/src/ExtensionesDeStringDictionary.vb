' Adds two helpers to this dictionary type: one inserts a key only when it is absent, and one
' renders every entry as comma-separated key=value text.
Imports System.Runtime.CompilerServices
Imports Sydadex.Sql

Public Module ExtensionesDeStringDictionary

    <Extension()>
    Public Sub AddIfNotExists(ByVal dic As Sydadex.Sql.StringDictionary(Of Object), key As String, obj As Object)
        ' An existing key keeps its old value, and the new object is dropped without an error.
        If dic.ContainsKey(key) Then Exit Sub
        dic.Add(key, obj)
    End Sub

    <Extension()>
    Public Function Serialize(ByVal dic As Sydadex.Sql.StringDictionary(Of Object)) As String
        Dim lstPairs As New List(Of String)
        For Each key As String In dic.Keys
            lstPairs.Add($"{key}={SydadexConvert.SydadexSerialize(dic.Item(key))}")
        Next
        Return String.Join(", ", lstPairs)
    End Function

End Module
