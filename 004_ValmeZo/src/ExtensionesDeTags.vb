' Reads tag dictionaries with defaults for missing keys. The Eval overloads unwrap IExpression
' values to their Value, and the typed overloads then convert the result with CreateFrom. Is and
' Visible build on Eval(Of Boolean) to read flags.
Imports Sydadex.Sql

Public Module ExtensionesDeTags

    <Runtime.CompilerServices.Extension>
    Public Function Name(tags As Dictionary(Of String, Object)) As String
        ' A Nothing dictionary makes the null-conditional test Nothing, which the If treats as
        ' False. Any stored value is converted to String on return.
        If tags?.ContainsKey("name") Then Return tags("name")
        Return Nothing
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function Existe(tags As Dictionary(Of String, Object), key As String) As Boolean
        Return If(tags?.ContainsKey(key), False)
    End Function

    ''' <summary>
    ''' The value of the tag (an expression gives its value), or Nothing when there is no such tag.
    ''' </summary>
    <Runtime.CompilerServices.Extension>
    Public Function Eval(tags As StringDictionary(Of Object), key As String) As Object
        If tags Is Nothing OrElse Not tags.ContainsKey(key) Then Return Nothing
        Dim value = tags(key)
        ' An expression is returned as its computed Value, not as the expression object; any other
        ' value is returned unchanged.
        Return If(TypeOf value Is IExpression, DirectCast(value, IExpression).Value, value)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function Eval(Of T)(tags As StringDictionary(Of Object), key As String) As T
        Dim value = tags.Eval(key)
        Return CreateFrom(GetType(T), value, Nothing)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function [Is](tags As StringDictionary(Of Object), key As String, Optional predetminado As Boolean = False) As Boolean
        ' A missing key returns the caller's default instead of converting Nothing. This overload
        ' does not check for a Nothing dictionary the way Eval does, so tags must not be Nothing.
        If Not tags.ContainsKey(key) Then Return predetminado
        Return tags.Eval(Of Boolean)(key)
    End Function

    <Runtime.CompilerServices.Extension>
    Public Function [Is](tags As StringDictionary(Of Object), key As String, values As String) As Boolean
        If Not tags.ContainsKey(key) Then Return False
        ' Compares the raw stored value's text, not the evaluated expression that Eval would
        ' return.
        Return values.EsIgualA(tags(key).ToString)
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function Eval(Of T)(tags As StringDictionary(Of Object), key As String, predeterminado As T) As T
        Dim value = tags.Eval(key)
        Dim result = CreateFrom(GetType(T), value, Nothing)
        ' A conversion that yields Nothing falls back to predeterminado, so a missing or
        ' unconvertible tag gives the default.
        If result Is Nothing Then
            Return predeterminado
        End If

        Return CType(result, T)
    End Function
    
    <Runtime.CompilerServices.Extension>
    Public Function Visible(tags As StringDictionary(Of Object)) As Boolean
        ' A missing "visible" tag counts as visible.
        If Not tags.ContainsKey("visible") Then Return True
        Return tags.Eval(Of Boolean)("visible")
    End Function
    
End Module
