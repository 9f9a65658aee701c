' Extension helpers for any object: null fallbacks, membership tests, one-time values, and
' serialization. JsonSydadexSerialize first reduces an object through the recursive
' JsonSerializableObject into dictionaries, lists and plain values, then writes indented JSON with
' JsonSerialize. ToJsonHttpResponseMessage sends that JSON as an HTTP response body.
' ObjectToDictionary round-trips through JSON. YamlSerialize handles strings as YAML scalars and
' sends other types to JSON.
Imports System.Net.Http
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Text.Json
Imports Sydadex.Sql

Public Module ExtensionesDeObject_Common

    ''' <summary>
    ''' Types that JsonSerializableObject returns unchanged, once every earlier branch has failed to
    ''' match.
    ''' </summary>
    Private SupportedTypes As New List(Of Type)(
        {GetType(String), GetType(Boolean), GetType(Byte), GetType(Integer), GetType(Short), GetType(Long), GetType(Double), GetType(Uri), GetType(DateTime), GetType(Decimal), GetType(UInteger), GetType(UShort), GetType(ULong)}
    )
    <Extension()>
    Public Function OrDefault(Of T)(value As Object, [Default] As T) As T
        ' A non-Nothing value that cannot convert to T makes CType throw; for example
        ' OrDefault(Nothing, 5) gives 5.
        Return If(value Is Nothing, [Default], CType(value, T))
    End Function
    <Extension()>
    Public Function IsNull(obj As Object) As Boolean
        Return obj Is Nothing
    End Function
    ''' <summary>
    ''' Whether the property has no value (Nothing) on the instance.
    ''' </summary>
    <Extension()>
    Public Function IsNull(prop As PropertyInfo, instance As Object) As Boolean
        Return prop.GetValue(instance) Is Nothing
    End Function
    ''' <summary>
    ''' Whether the object is a T (TypeOf obj Is T); False for Nothing.
    ''' </summary>
    <Extension()>
    Public Function [Is](Of T)(obj As Object) As Boolean
        Return TypeOf obj Is T
    End Function
    <Extension()>
    Public Function Assembly(obj As Object) As Assembly
        ' The assembly that defines the runtime type of the object, or Nothing when there is no
        ' object.
        Return If(obj Is Nothing, Nothing, System.Reflection.Assembly.GetAssembly(obj.GetType()))
    End Function
    <Extension>
    Public Function Repeat(Of T)(obj As T, times As Integer) As IEnumerable(Of T)
        Return System.Linq.Enumerable.Repeat(obj, times)
    End Function
    <Extension>
    Public Function [In](Of T)(item As T, list As IEnumerable(Of T)) As Boolean
        Return list.Contains(item)
    End Function
    <Extension>
    Public Function NotIn(Of T)(e As T, values As IEnumerable(Of T)) As Boolean
        Return Not e.In(values)
    End Function

    ''' <summary>
    ''' CallerMemberName fills name with the calling member's name, so a property getter can call
    ''' GetOnce(Function() ...) without naming itself; the instance, delegate and name go to
    ''' InstanceMemorizer(Of T).
    ''' </summary>
    <Extension>
    Public Function GetOnce(Of T)(instance As T, action As Func(Of Object), <CallerMemberName> Optional name As String = Nothing) As Object
        Return InstanceMemorizer(Of T).GetOnce(instance, action, name)
    End Function

    <Extension>
    Public Function JsonSerialize(Of T)(obj As T) As String
        Dim options As New JsonSerializerOptions With {.WriteIndented = True}
        Return System.Text.Json.JsonSerializer.Serialize(obj, options)
    End Function
    <Extension>
    Public Function ObjectToDictionary(Of T)(obj As T) As ObjectDictionary
        ' An ObjectDictionary is returned as the same instance. Any other object is written to
        ' JSON and parsed back, so only what System.Text.Json writes reaches the dictionary.
        Return If(TypeOf obj Is ObjectDictionary, obj.Cast(Of ObjectDictionary)(), JsonToDictionary(JsonSerialize(obj)))
    End Function
    <Extension>
    Public Function JsonSydadexSerialize(Of T)(obj As T) As String
        Return JsonSerialize(JsonSerializableObject(obj))
    End Function

    ''' <summary>
    ''' ByRef means that, when called on a variable or field, the factory's result is stored back
    ''' into it; f runs only while the value is Nothing.
    ''' </summary>
    <Extension>
    Public Function SetIfNull(Of T)(ByRef obj As T, f As Func(Of T)) As T
        If obj Is Nothing Then
            obj = f.Invoke
        End If
        Return obj
    End Function
    <Extension>
    Public Function IfIsNull(Of T)(obj As T, f As Func(Of T)) As T
        If obj Is Nothing Then
            obj = f.Invoke
        End If
        Return obj
    End Function


    ' Implementación auxiliar de JsonSydadexSerialize.
    Private Function JsonSerializableObject(item As Object) As Object
        ' Nothing reduces to Nothing, before GetType is called.
        If item Is Nothing Then Return Nothing
        Dim baseType As Type = item.GetType.SerializationType

        ' Branches are tested in order. ICustomSerialize wins over every other case, a DataTable
        ' is caught before the general enumerable branch, and dictionaries are caught before that
        ' branch too, since they are also enumerable.
        If TypeOf item Is ICustomSerialize Then
            Return JsonSerializableObject(CType(item, ICustomSerialize).SerializeAs)

        ElseIf baseType IsNot Nothing Then

            Dim dic As StringDictionary(Of Object) = New StringDictionary(Of Object)
            ' TypeName comes first, then one entry per serializable property that
            ' MustSerializeValue accepts; a property whose value reduces to Nothing is left out.
            dic.Add("TypeName", baseType.SdlName)
            For Each prop In baseType.GetSerializableProperties
                Dim value = prop.Get(item)
                If prop.MustSerializeValue(value) Then
                    Dim serialized = JsonSerializableObject(value)
                    If serialized IsNot Nothing Then dic.Add(prop.Name, serialized)
                End If
            Next
            Return dic

        ElseIf item.GetType.IsSpecificTypeOf(GetType(StringDictionary(Of ))) Then

            Dim idic = CType(item, IDictionary)
            ' Unlike typed objects, every key is kept here even when its value reduces to Nothing,
            ' and keys are turned into strings with CStr.
            Dim specialType = item.GetType.SpecificArgumentType
            Dim dic As StringDictionary(Of Object) = New StringDictionary(Of Object)
            dic.Add("TypeName", "DICTIONARY")
            dic.Add("DictionaryType", specialType.CommonName)
            For Each key In idic.Keys
                Dim serialized = JsonSerializableObject(idic(key))
                dic.Add(CStr(key), serialized)
            Next
            Return dic

        ElseIf TypeOf item Is DataTable Then

            ' Por el momento, dejamos a la DataTable afuera de los IEnumerable ya que en general es más correcto
            ' tratarla como una colección de registros (DataRows).
            Return JsonSerializableObject(CType(item, DataTable).Rows)

        ElseIf TypeOf item Is DataRow Then

            Return CType(item, DataRow).ToStringDictionary()

        ElseIf TypeOf item Is IDictionary Then
            ' Salvo excepciones, la JsonSerializableObject de un diccionario genérico será el mismo diccionario.
            Return item

        ElseIf TypeOf item Is IO.DirectoryInfo Then
            Return item.ToString

        ElseIf item.GetType.IsEnumerableType Then
            ' Each element is reduced recursively, and the resulting list is passed through
            ' NullIfEmpty.
            Return CType(item, IEnumerable).Cast(Of Object)().
                Select(Function(i) JsonSerializableObject(i)).ToList.NullIfEmpty

        ElseIf item.GetType.IsEnum Then
            Return item.ToString


        ElseIf item.GetType.IsIn(SupportedTypes) Then
            Return item

        ElseIf TypeOf item Is Type Then
            Return DirectCast(item, Type).CommonName
        ElseIf TypeOf item Is Version Then
            Return DirectCast(item, Version).ToString
        End If

        ' No branch matched, so the value becomes Nothing and the enclosing property is dropped.
        Return Nothing
    End Function

    <Extension>
    Public Function YamlSerialize(Of T)(value As T) As String

        ' Strings are quoted only when needed. "123" becomes "\"123\"" so it stays text, "abc"
        ' stays bare, "a b" gets double quotes, text containing only double quotes gets single
        ' quotes, and text with both kinds has its double quotes turned into single quotes and is
        ' wrapped in double quotes.
        If value Is Nothing Then Return "null"

        ' The Uri re-enters as a String, so it goes through the string rules.
        If GetType(T) Is GetType(Uri) Then Return YamlSerialize(value.ToString)
        ' The test uses the static type T, so a String passed as Object is written as JSON, not
        ' YAML.
        If Not GetType(T) Is GetType(String) Then Return JsonSerialize(value)

        Dim text As String = DirectCast(CType(value, Object), String)
        text = text.EnUnaLinea
        If text.AreAllDigits Then Return text.EntrecomillaDoble
        If text.AreAllLettersOrDigits Then Return text
        If Not text.Contains("""") Then Return text.EntrecomillaDoble
        If Not text.Contains("'") Then Return text.EntrecomillaSimple
        Return text.Replace("""", "'").EntrecomillaDoble
    End Function

    <Extension>
    Public Function ToJsonHttpResponseMessage(Of T)(obj As T, Optional statusCode As System.Net.HttpStatusCode = System.Net.HttpStatusCode.OK) As HttpResponseMessage
        ' The body uses JsonSydadexSerialize, so typed objects carry TypeName entries.
        Return ExtensionesDeString.ToHttpResponseMessage(
                JsonSydadexSerialize(obj),
                MimeType.json,
                statusCode)
    End Function

    ''' <summary>
    ''' The object, or the value given when it is Nothing. Not an extension: called without a
    ''' receiver inside a class (IfIsNull(a, b)), an extension would take Me as its first argument.
    ''' </summary>
    Public Function IfIsNull(Of T)(obj As T, valueIfNull As T) As T
        Return Sydadex.Sql.ExtensionesDeObject_Sql.IfIsNull(obj, valueIfNull)
    End Function

    ''' <summary>
    ''' The object as T (see Sydadex.Sql.ExtensionesDeObject_Sql.Cast), for calls without receiver.
    ''' </summary>
    Public Function Cast(Of T)(obj As Object) As T
        Return Sydadex.Sql.ExtensionesDeObject_Sql.Cast(Of T)(obj)
    End Function

End Module
