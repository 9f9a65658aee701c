' Converts form or query collections into SQL variable definitions and expression dictionaries. A
' "paramlist" entry holds compressed, serialized variable definitions. A "p" entry holds a
' compressed set of values or variables. Other keys hold encoded expressions. Variables combines
' these: it reads the definitions and yields typed variables whose values come through GetValue.
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Collections.Specialized
Imports Crono.Sql
Imports System.Data.SqlClient

Public Module ExtensionesDeNameValueCollection

	<Extension>
	Public Function ParameterListDefinition(formData As NameValueCollection) As IEnumerable(Of ISqlVariable)
		' A missing collection or a missing "paramlist" entry both end in an empty sequence, never
		' Nothing.
		Dim result = If(formData Is Nothing, Nothing, GetElement(formData, "paramlist")?.
			UnzipSecure.CronoDeserializeList(Of ISqlVariable))
		Return If(result, {})
	End Function

	<Extension>
	Public Function GetElement(nvc As System.Collections.Specialized.NameValueCollection, name As String) As String
		If nvc Is Nothing Or name Is Nothing Then
			Return Nothing
		Else
			Return nvc.Item(name)
		End If
	End Function

	<Extension>
	Public Function GetValue(nvc As System.Collections.Specialized.NameValueCollection, sqlVariable As ISqlVariable) As Sydadex.Sql.IExpression
		Dim varName = If(sqlVariable Is Nothing, Nothing, sqlVariable.Name)
		If nvc Is Nothing Or varName Is Nothing Then
			Return Nothing
		ElseIf nvc.AllKeys.Contains(varName) Then
			Dim dbType As SqlDbType = sqlVariable.DataType.ToSqlDbDatatype
			If sqlVariable.IsArray Then
				Return nvc.Item(varName).ToConstantExpressionList(dbType) 'Strings list, dates list, numeric list, ...
			Else
				Return nvc.Item(varName).ToConstantExpression(dbType)  'AS a rule, only a string (or numeric value)
			End If
		Else
			Return Nothing
		End If
	End Function

	<Extension>
	Public Function ToExpressionDictionary(nvc As System.Collections.Specialized.NameValueCollection, optionalVariables As Sydadex.Sql.ExpressionDictionary) As Sydadex.Sql.ExpressionDictionary
		Dim result = nvc.ToExpressionDictionary
		' Keeps only keys also present in optionalVariables. The key snapshot taken by ToList lets
		' entries be removed inside the loop.
		If optionalVariables IsNot Nothing And result IsNot Nothing Then
			For Each key In result.Keys.ToList
				If Not optionalVariables.ContainsKey(key) Then
					result.Remove(key)
				End If
			Next
		End If
		Return result
	End Function

	<Extension>
	Public Function ToExpressionDictionary(nvc As System.Collections.Specialized.NameValueCollection) As Sydadex.Sql.ExpressionDictionary

		' An empty collection gives Nothing rather than an empty dictionary.
		If nvc Is Nothing OrElse nvc.Count = 0 Then
			Return Nothing
		End If

		Const zippedKey As String = "p"

		Dim result As Sydadex.Sql.ExpressionDictionary = Nothing
		If nvc.Contains(zippedKey) Then
			result = nvc.Item(zippedKey).UnzipToExpressionDictionary
		Else
			result = New Sydadex.Sql.ExpressionDictionary
		End If

		' Plain keys are applied after the unzipped "p" entries, so AddOrUpdate lets a plain field
		' override a zipped value of the same name.
		For Each strKey As String In nvc.AllKeys.SkipNulls
			If strKey <> zippedKey Then
				Dim expKey = ExtensionesDeString.DecodeExpression(nvc(strKey))
				result.AddOrUpdate(strKey, expKey)
			End If
		Next
		Return result

	End Function


	<Extension>
	Public Function GetParameters(nvc As NameValueCollection) As Sydadex.Sql.ExpressionDictionary

		If nvc Is Nothing OrElse nvc.Count = 0 Then
			Return Nothing
		End If

		Const zippedKey As String = "p"

		' The three sources are exclusive. A "p" entry wins and every other key is ignored, then
		' "json", and only then the individual keys.
		If nvc.Contains(zippedKey) Then
			Return Crono.Sql.ExtensionesDeString.ToExpressionDictionary(nvc.Item(zippedKey))
		End If

		If nvc.Contains("json") Then
			Dim json As String = nvc("json")
			Dim objectDic = json.JsonToStringDictionary
			Dim result As New Sydadex.Sql.ExpressionDictionary
			For Each strKey As String In objectDic.Keys
				Dim obj = objectDic(strKey)
				' Each JSON value is re-serialized and parsed back into an expression, so its type
				' survives the conversion.
				result.Add(strKey, CronoConvert.CronoSerialize(obj).ToExpression)
			Next
			Return result
		End If

		Dim pairs As New Sydadex.Sql.ExpressionDictionary
		For Each strKey As String In nvc.AllKeys.SkipNulls
			Dim expKey = ExtensionesDeString.DecodeExpression(nvc(strKey))
			pairs.AddOrUpdate(strKey, expKey)
		Next
		Return pairs

	End Function

	<Extension>
	Public Iterator Function Variables(nvc As System.Collections.Specialized.NameValueCollection) As IEnumerable(Of Sydadex.Sql.ISqlVariable)

		If nvc Is Nothing Then
			Return
		End If

		Dim parameterList = nvc.ParameterListDefinition
		' Variables inside "p" are yielded as they are. Other keys count only when they start with
		' "@", are not arrays in the definition list and have a matching definition. Keys without
		' a definition are skipped silently.
		For Each varKey As String In nvc.AllKeys
			If varKey = "p" Then
				For Each p In nvc(varKey).TryUnzip.CronoDeserializeList(Of ISqlVariable)
					Yield p
				Next
				Continue For
			End If

			If varKey?.StartsWith("@") AndAlso Not parameterList.IsArray(varKey) Then
				'Buscamos el valor (si existe) en los datos de la solicitud:
				Dim formVariable = parameterList.GetVariable(varKey)
				If formVariable IsNot Nothing Then
					Dim value = nvc.GetValue(formVariable)
					Dim result As New Sydadex.Sql.SqlVariable(varKey, value)
					result.DataType = formVariable.DataType
					Yield result
				End If
			End If
		Next

	End Function

End Module
