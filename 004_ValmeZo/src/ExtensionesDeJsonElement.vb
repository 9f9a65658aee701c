' Converts System.Text.Json elements into other shapes: typed objects filled by reflection, XML
' documents, dictionaries and lists, and objects whose class is named by a "TypeName" property.
' IsObject, IsArray, IsScalar and GetScalarValue underlie every conversion, and GetScalarValue
' turns scalars into String, Boolean, Integer, Long, Double or Nothing. The XML path runs ToXML,
' then AddTable, then AddChildren, and back into AddTable for nested values. RemoveNodesElement
' works on the ToDictionary form and serializes it back into a JsonElement.
Imports System.Text.Json
Imports Sydadex.Sql

Public Module ExtensionesDeJsonElement
	Public Const TypeNamePropertyName As String = "TypeName"
	Public Const DictionaryTypeName As String = "DICTIONARY"
	Public Const DictionaryTypeNamePropertyName As String = "DictionaryType"

	''' <summary>
	''' The untyped result of DeserializeOf is returned as T.
	''' </summary>
	Public Function Deserialize(Of T)(ByVal json As JsonElement) As T
		Return DeserializeOf(json, GetType(T))
	End Function

	''' <summary>
	''' Recurses by JSON kind. Scalars go through CreateFrom. Objects construct targetType and set
	''' only properties found by name, so JSON names with no match are skipped. Arrays become a list
	''' of the item type.
	''' </summary>
	Private Function DeserializeOf(ByVal json As JsonElement, ByVal targetType As Type) As Object
		If IsScalar(json) Then
			Return Sydadex.Sql.ExtensionesDeType.CreateFrom(targetType, GetScalarValue(json), Nothing)
		End If
		If IsObject(json) Then
			Dim o = Sydadex.Sql.ExtensionesDeType.InvokeConstructor(targetType)
			For Each p In Properties(json)
				Dim prop = Sydadex.Sql.ExtensionesDeType.GetPropertyByName(targetType, p.Name)
				If prop IsNot Nothing Then
					Dim value = DeserializeOf(p.Value, prop.PropertyType)
					prop.SetValue(o, value)
				End If
			Next
			Return o
		End If
		' An array is only read when the target is a generic enumerable. Otherwise, for example an
		' array aimed at an Integer property, the result is Nothing.
		If IsArray(json) AndAlso Sydadex.Sql.ExtensionesDeType.IsGenericEnumerableType(targetType) Then
			Dim itemType = Sydadex.Sql.ExtensionesDeType.SpecificArgumentType(targetType)
			Dim lista = Sydadex.Sql.ExtensionesDeType.CreateList(itemType)
			For Each p In ArrayItems(json)
				Dim itemValue = DeserializeOf(p, itemType)
				lista.Add(itemValue)
			Next
			Return lista
		End If
		Return Nothing
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function ToXML(ByVal json As JsonElement) As XDocument
		Dim xdoc = New XDocument
		Dim xroot As XElement = ExtensionesDeXDocument.AddElement(xdoc, "root")
		If IsArray(json) Then
			AddTable(xroot, "MyTable", json)
		Else
			For Each prop In json.EnumerateObject
				AddTable(xroot, prop)
			Next
		End If
		Return xdoc
	End Function
	''' <summary>
	''' Adds one element named tableName for each array item. Anything other than an array throws.
	''' </summary>
	Private Sub AddTable(ByVal xnode As XContainer, ByVal tableName As String, ByVal token As JsonElement)
		If IsArray(token) Then
			For Each child In token.EnumerateArray
				AddChildren(ExtensionesDeXDocument.AddElement(xnode, tableName), child)
			Next
		Else
			Throw New NotExpectedException
		End If
	End Sub
	''' <summary>
	''' An array property repeats its name once per item, so {"a":[{"x":1},{"x":2}]} gives two
	''' &lt;a&gt; elements. Any other value gives a single element.
	''' </summary>
	Private Sub AddTable(ByVal xnode As XContainer, ByVal prop As JsonProperty)
		If IsArray(prop.Value) Then
			For Each item In prop.Value.EnumerateArray
				AddChildren(ExtensionesDeXDocument.AddElement(xnode, prop.Name), item)
			Next
		Else
			AddChildren(ExtensionesDeXDocument.AddElement(xnode, prop.Name), prop.Value)
		End If
	End Sub
	''' <summary>
	''' A scalar becomes text content. Scalar members of an object become child elements, and other
	''' members go back through AddTable. An array reaching here, such as an item of a nested array
	''' [[1]], throws NotImplementedException.
	''' </summary>
	Private Sub AddChildren(ByVal xnode As XContainer, ByVal token As JsonElement)
		If IsScalar(token) Then
			xnode.Add(GetScalarValue(token))
			Exit Sub
		End If
		If IsObject(token) Then
			For Each child In token.EnumerateObject
				If IsScalar(child.Value) Then
					Dim name = child.Name
					' XML element names cannot start with "+" or "-", so these two keys get fixed
					' names. No other name is rewritten.
					Select Case name
						Case "+1" : name = "plus1"
						Case "-1" : name = "minus1"
					End Select
					Dim element = ExtensionesDeXDocument.AddElement(xnode, name)
					Dim value = GetScalarValue(child.Value)
					' Numeric values go through CDbl and ToNeutralFormat, so Integer and Long
					' values are formatted as Doubles too. Strings have invalid XML characters
					' removed, and a JSON null leaves the element empty.
					Dim stringValue = If(value IsNot Nothing AndAlso ExtensionesDeType.IsNumericType(value.GetType),
						Sydadex.Sql.ExtensionesDeDouble.ToNeutralFormat(CDbl(value)),
						If(value IsNot Nothing, ExtensionesDeString.CleanInvalidXmlChars(value.ToString), Nothing)
					)
					element.Add(stringValue)
				Else
					AddTable(xnode, child)
				End If
			Next
		Else
			Throw New NotImplementedException
		End If
	End Sub

#Region "Element types"
	Friend Function IsObject(ByVal element As JsonElement) As Boolean
		Return element.ValueKind = JsonValueKind.Object
	End Function
	Friend Function IsArray(ByVal element As JsonElement) As Boolean
		Return element.ValueKind = JsonValueKind.Array
	End Function
	Friend Function IsScalar(ByVal element As JsonElement) As Boolean
		' Null and Undefined count as scalars here, along with strings, numbers and booleans.
		Return Not IsObject(element) And Not IsArray(element)
	End Function

	Friend Function GetScalarValue(ByVal element As JsonElement) As Object
		If element.ValueKind = JsonValueKind.String Then
			Return element.GetString
		End If
		If element.ValueKind = JsonValueKind.True Then
			Return True
		End If
		If element.ValueKind = JsonValueKind.False Then
			Return False
		End If
		If element.ValueKind = JsonValueKind.Number Then
			' Fractional numbers such as 2.5 return as Double. Whole numbers within Int32 range,
			' such as 7, return as Integer through GetInt32 further down.
			Dim d = element.GetDouble
			If Not ExtensionesDeDouble.IsInteger(d) Then
				Return d
			End If
			' Integral values above Int32 range that Int64 can read come back as Int64, e.g.
			' 3000000000; the rest stay Double. Values
			' below Int32.MinValue fail GetInt32 and fall to the catch, so -3000000000 comes
			' back as the Double.
			If d > Integer.MaxValue Then
				Dim l As Long
				If element.TryGetInt64(l) Then
					Return l
				End If
				Return d
			End If
			Try
				Return element.GetInt32
			Catch ex As Exception
				Return d
			End Try
		End If
		' Null and Undefined give Nothing.
		Return Nothing
	End Function


	<Runtime.CompilerServices.Extension>
	Friend Function ToNetType(ByVal token As JsonElement) As Object
		If IsScalar(token) Then
			Return GetScalarValue(token)
		End If
		If IsArray(token) Then
			Return token.EnumerateArray.Select(Of Object)(Function(t) ToNetType(t)).ToList
		End If
		If IsObject(token) Then
			With token
				Dim sdlClass = CStr(ToNetType(.GetProperty(TypeNamePropertyName)))
				If sdlClass Is Nothing Then
					Return Nothing
				End If
				' The type named by DictionaryType is both the StringDictionary generic argument
				' and the type each entry is converted to. Every other property becomes an entry
				' keyed by its name.
				If sdlClass = DictionaryTypeName Then
					Dim keyType = Sydadex.Sql.ExtensionesDeString.StringToType(CStr(ToNetType(.GetProperty(DictionaryTypeNamePropertyName))))
					If keyType Is Nothing Then
						Return Nothing
					End If
					Dim dic = CType(Sydadex.Sql.ExtensionesDeType.InvokeConstructor(Sydadex.Sql.ExtensionesDeType.MakeSpecificType(GetType(StringDictionary(Of )), keyType)), IDictionary)
					For Each child In .EnumerateObject
						If ExtensionesDeObject_Common.NotIn(child.Name, {TypeNamePropertyName, DictionaryTypeNamePropertyName}) Then
							Dim value = Sydadex.Sql.ExtensionesDeType.CreateFrom(keyType, ToNetType(child.Value), Nothing)
							If TypeOf value Is IStringKey Then
								' Entries that implement IStringKey also learn their own key,
								' which is the property name.
								CType(value, IStringKey).Key = child.Name
							End If
							dic.Add(child.Name, value)
						End If
					Next
					' Initialize runs only after all entries are added, so it sees the full
					' dictionary.
					If TypeOf dic Is IInitialize Then
						CType(dic, IInitialize).Initialize()
					End If
					Return dic
				End If
				' TypeName is resolved through CurrentDomain, and its concrete type is
				' constructed. Only serializable properties that have a setter and are present in
				' the JSON are assigned, so the rest keep their constructor values.
				Dim type_ = CurrentDomain.DeserializationSdlType(sdlClass)
				Dim obj = Sydadex.Sql.ExtensionesDeType.InvokeConstructor(Sydadex.Sql.ExtensionesDeType.ConcreteType(type_))
				For Each p In Sydadex.Sql.ExtensionesDeType.GetSerializableProperties(type_)
					Dim token_ As JsonElement
					If p.SetMethod IsNot Nothing AndAlso .TryGetProperty(p.Name, token_) Then
						Dim value = ToNetType(token_)
						p.SetValue(obj, Sydadex.Sql.ExtensionesDeType.CreateFrom(p.PropertyType, value, Nothing))
					End If
				Next
				If TypeOf obj Is IInitialize Then
					CType(obj, IInitialize).Initialize()
				End If
				Return obj
			End With
		End If
		Return token
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function TryGetPropertyIfExists(Of T)(ByVal item As JsonElement, ByVal name As String) As T
		' Runs the same lookup as GetPropertyIfExists through CoreModule.Try, with Nothing as its
		' second argument.
		Return Sydadex.Sql.CoreModule.Try(Of T)(Function() GetPropertyIfExists(Of T)(item, name), Nothing)
	End Function
	<Runtime.CompilerServices.Extension>
	Public Function GetPropertyIfExists(Of T)(ByVal item As JsonElement, ByVal name As String) As T
		Dim prop As JsonElement
		If item.TryGetProperty(name, prop) Then
			Return Sydadex.Sql.ExtensionesDeType.CreateFrom(GetType(T), GetScalarValue(prop), Nothing)
		End If
		Return Nothing
	End Function
#End Region

	''' <summary>
	''' Non-objects yield an empty sequence, so callers can loop over any element.
	''' </summary>
	Public Function Properties(ByVal element As JsonElement) As IEnumerable(Of JsonProperty)
		If IsObject(element) Then
			Return element.EnumerateObject
		End If
		Return {}
	End Function

	Public Function ArrayItems(ByVal element As JsonElement) As IEnumerable(Of JsonElement)
		If IsArray(element) Then
			Return element.EnumerateArray
		End If
		Return {}
	End Function

	''' <summary>
	''' Scalars stay as JsonElement rather than being converted, while objects and arrays become
	''' StringDictionary and List.
	''' </summary>
	Private Function ToObject(ByVal item As JsonElement) As Object
		If IsScalar(item) Then
			Return item
		ElseIf IsObject(item) Then
			Return ToDictionary(item)
		ElseIf IsArray(item) Then
			Return ArrayItems(item).Select(Of Object)(Function(i) ToObject(i)).ToList
		Else
			Throw New NotExpectedException
		End If
	End Function
	Public Function ToDictionary(ByVal element As JsonElement) As StringDictionary(Of Object)
		Dim dict = New StringDictionary(Of Object)
		For Each p In Properties(element)
			dict.Add(p.Name, ToObject(p.Value))
		Next
		Return dict
	End Function

	''' <summary>
	''' Round-trips through ToDictionary and JSON text. A nested object whose only key is "nodes" is
	''' replaced by that key's value, so {"a":{"nodes":[1]}} becomes {"a":[1]}.
	''' </summary>
	Public Function RemoveNodesElement(ByVal element As JsonElement) As JsonElement
		Dim dict = ToDictionary(element)
		RemoveNodesElement(CObj(dict))
		Return ExtensionesDeString.JsonDeserialize(Of JsonElement)(ExtensionesDeObject_Common.JsonSerialize(dict))
	End Function
	Private Sub RemoveNodesElement(ByVal obj As Object)
		If TypeOf obj Is StringDictionary(Of Object) Then
			Dim dic = CType(obj, StringDictionary(Of Object))
			For Each entry In dic
				' Recursing first lets inner wrappers collapse before the outer check runs. The
				' root dictionary and list items are never replaced themselves; only dictionary
				' entries are.
				RemoveNodesElement(entry.Value)
				If TypeOf entry.Value Is StringDictionary(Of Object) Then
					Dim stringDic = CType(entry.Value, StringDictionary(Of Object))
					If (stringDic.Count = 1) AndAlso (stringDic.Keys.Single = "nodes") Then
						dic.Item(entry.Key) = stringDic.Single.Value
					End If
				End If
			Next
		ElseIf TypeOf obj Is List(Of Object) Then
			For Each item In CType(obj, List(Of Object))
				RemoveNodesElement(item)
			Next
		End If
	End Sub

	Public Function FindPropertyValue(Of T)(ByVal element As JsonElement, ByVal propertyName As String) As T
		' Searches the whole tree, including array items, in the depth-first order of
		' AllProperties. The first equivalent name wins, and when nothing matches the default of T
		' is returned.
		Dim props = AllProperties(element).Where(Function(p) Sydadex.Sql.ExtensionesDeString.EsEquivalente(p.Name, propertyName)).ToList
		If props.Count = 0 Then
			Return Sydadex.Sql.ExtensionesDeType.DefaultValue(GetType(T))
		End If
		Return Deserialize(Of T)(props.First.Value)
	End Function

	Public Function ToDataSet(ByVal element As JsonElement) As DataSet
		Return ExtensionesDeString.JsonToDataset(element.ToString)
	End Function

	<Runtime.CompilerServices.Extension>
	Public Function Clean(ByVal obj As JsonElement) As Object
		If obj.ValueKind = JsonValueKind.Object Then
			Dim dict As New ObjectDictionary
			For Each prop In obj.EnumerateObject
				dict.Add(prop.Name, Clean(prop.Value))
			Next
			Return dict
		ElseIf IsScalar(obj) Then
			Return GetScalarValue(obj)
		ElseIf IsArray(obj) Then
			' Each pair keeps the original item, but only the cleaned value reaches the List(Of
			' Object).
			Return Enumerable.ToList(obj.EnumerateArray.Select(Function(item) New With {.item = item, .cleaned = Clean(item)}).Select(Function(a) a.cleaned))
		Else
			Return obj
		End If
	End Function
	''' <summary>
	''' Expects an array of flat objects. A non-array gives an empty list, non-object rows give
	''' empty dictionaries, and nested values become Nothing. A row with a repeated property name
	''' makes Dictionary.Add throw.
	''' </summary>
	Public Function ToList(ByVal element As JsonElement) As List(Of Dictionary(Of String, Object))
		Dim lista = New List(Of Dictionary(Of String, Object))
		For Each row In ArrayItems(element)
			Dim dict = New Dictionary(Of String, Object)
			For Each prop In Properties(row)
				dict.Add(prop.Name, GetScalarValue(prop.Value))
			Next
			lista.Add(dict)
		Next
		Return lista
	End Function

	''' <summary>
	''' Yields each property before its descendants, then walks array items. In {"a":{"b":1},"c":2}
	''' the order is a, b, c.
	''' </summary>
	Private Iterator Function AllProperties(ByVal element As JsonElement) As IEnumerable(Of JsonProperty)
		For Each prop In Properties(element)
			Yield prop
			For Each prop2 In AllProperties(prop.Value)
				Yield prop2
			Next
		Next
		For Each item In ArrayItems(element)
			For Each prop In AllProperties(item)
				Yield prop
			Next
		Next
	End Function
End Module
