' Reflection helpers that let a request dispatcher treat controller methods as HTTP endpoints.
' They invoke a method with zero or one argument and read its HTTP verb, route and description
' attributes. They bind a request body by deserializing JSON into the method's single parameter
' type. Authorization is resolved in a fixed order: the method first, then its declaring type,
' then the assembly default. BasicReturnType reduces a return type to the entity type it carries.
Imports System.IO
Imports System.Net.Http
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Crono.Sql
Imports Microsoft.AspNetCore.Authorization
Imports Microsoft.AspNetCore.Http
Imports Microsoft.AspNetCore.Mvc

Public Module ExtensionesDeMethodInfo

	<Extension>
	Public Function Invoke(method As MethodInfo, obj As Object) As Object
		Return method.Invoke(obj, Nothing)
	End Function

	<Extension>
	Public Function Invoke(method As MethodInfo, obj As Object, singleParameter As Object) As Object
		Return method.Invoke(obj, {singleParameter})
	End Function

	<Extension>
	Public Sub InvokeStatic(method As MethodInfo, Optional parameters As Object() = Nothing)
		method.Invoke(Nothing, parameters)
	End Sub

	<Extension>
	Public Sub InvokeStatic(method As MethodInfo, singleParameter As Object)
		method.Invoke(Nothing, {singleParameter})
	End Sub

	<Extension>
	Public Function InvokeStaticFunction(Of T)(method As MethodInfo, Optional parameters As Object() = Nothing) As T
		Return method.Invoke(Nothing, parameters)
	End Function

	<Extension>
	Public Function DescriptionAttribute(method As MethodInfo) As String
		' Yields Nothing when the method has no such attribute, because of the null-conditional
		' access.
		Return method.GetAttribute(Of Sydadex.Sql.DescriptionAttribute)?.Description
	End Function

	<Extension>
	Public Function GetSingleMethodByName(type As Type, name As String) As MethodInfo
		' Single throws when no method matches and when several do, so overloads sharing the name
		' make this fail.
		Return type.GetMethods.Where(Function(m) m.Name.EsEquivalente(name)).Single
	End Function

	''' <summary>
	''' Only the four verb attributes are checked. A method with none of them is treated as GET, and
	''' a method with more than one throws.
	''' </summary>
	<Extension>
	Public Function HttpMethodAtttribute(mi As MethodInfo) As HttpMethod
		Dim result As HttpMethod
		Dim httpMethods As New List(Of HttpMethod)
		If mi.HasAttribute(Of HttpGetAttribute) Then httpMethods.Add(HttpMethod.Get)
		If mi.HasAttribute(Of HttpPostAttribute) Then httpMethods.Add(HttpMethod.Post)
		If mi.HasAttribute(Of HttpPutAttribute) Then httpMethods.Add(HttpMethod.Put)
		If mi.HasAttribute(Of HttpDeleteAttribute) Then httpMethods.Add(HttpMethod.Delete)
		If httpMethods.Count > 1 Then Throw New NotImplementedException
		If httpMethods.Count = 0 Then
			result = HttpMethod.Get
		Else
			result = httpMethods.Single
		End If
		Return result
	End Function

	<Extension>
	Public Function RouteAttribute(mi As MethodInfo) As RouteAttribute
		Return mi.GetAttribute(Of RouteAttribute)
	End Function

	<Extension>
	Public Function SingleParameterType(method As MethodInfo) As Type
		Dim result As Type
		If method.GetParameters.Count = 1 Then
			result = method.GetParameters.Single.ParameterType
		Else
			result = Nothing
		End If
		Return result
	End Function

	<Extension>
	Public Function InvokeControllerAction(method As MethodInfo, controller As Object, req As ApiRequest) As Object
		Return InvokeControllerAction(method, controller, req.Body)
	End Function

	<Extension>
	Public Function InvokeControllerAction(method As MethodInfo, controller As Object, body As Stream) As Object
		' Reads the whole stream into text before binding, so the stream is left at its end.
		Return InvokeControllerAction(method, controller, body.ReadToEnd)
	End Function

	<Extension>
	Public Function InvokeControllerAction(method As MethodInfo, controller As Object, body As String) As Object
		Dim result As Object
		Dim p = SingleParameterType(method)
		If p IsNot Nothing Then
			' A Nothing body is passed through as a Nothing argument rather than deserialized.
			' Otherwise the JSON text becomes an instance of the parameter type.
			Dim obj = If(body Is Nothing, Nothing, body.JsonDeserializeOf(p))
			result = Invoke(method, controller, obj)
		Else
			result = Invoke(method, controller)
		End If
		Return result
	End Function

	<Extension>
	Public Function AuthorizationMode(mi As MethodInfo) As AuthorizationMode
		Dim result As AuthorizationMode
		If mi Is Nothing Then
			result = Common.AuthorizationMode.None
		ElseIf mi.HasAttribute(Of AllowAnonymousAttribute) Then
			result = Common.AuthorizationMode.AllowAnonymous
		ElseIf mi.HasAttribute(Of AuthorizeAttribute) Then
			result = Common.AuthorizationMode.Authenticated
		Else
			result = mi.DeclaringType.AuthorizationMode
		End If
		Return result
	End Function

	<Extension>
	Public Function AuthorizationMode(t As Type) As AuthorizationMode
		Dim result As AuthorizationMode
		If t.HasAttribute(Of AllowAnonymousAttribute) Then
			result = Common.AuthorizationMode.AllowAnonymous
		ElseIf t.HasAttribute(Of AuthorizeAttribute) Then
			result = Common.AuthorizationMode.Authenticated
		Else
			result = t.Assembly.AuthorizationMode
		End If
		Return result
	End Function

	<Extension>
	Public Function AuthorizationMode(a As Assembly) As AuthorizationMode
		Dim result As AuthorizationMode
		If a.HasAttribute(Of DefaultAuthorizationAttribute) Then
			result = a.CustomAttribute(Of DefaultAuthorizationAttribute).Mode
		Else
			result = Common.AuthorizationMode.None
		End If
		Return result
	End Function

	<Extension>
	Public Function AllowAnonymous(mi As MethodInfo) As Boolean
		Return mi.AuthorizationMode = Common.AuthorizationMode.AllowAnonymous
	End Function

	<Extension>
	Public Function NeedsAuthentication(mi As MethodInfo) As Boolean
		Return mi.AuthorizationMode = Common.AuthorizationMode.Authenticated
	End Function

	<Extension>
	Public Function GetRouteValues(method As MethodInfo, path As String) As Microsoft.AspNetCore.Routing.RouteValueDictionary
		Return ExtensionesDeRouteAttribute.GetRouteValues(method.RouteAttribute, path)
	End Function

	<Extension>
	Public Function BasicReturnType(mi As MethodInfo) As Type
		Dim result As Type
		result = mi.ReturnType
		If result Is Nothing Then
			result = Nothing
		Else
			If result.IsGenericEnumerableType Then
				result = result.GenericArgumentType
			End If
			If result Is GetType(ObjectDictionary) Then
				result = Nothing
			ElseIf result Is GetType(HttpResponseMessage) Then
				result = Nothing
			ElseIf result Is GetType(JsonSchema) Then
				result = Nothing
			ElseIf result Is GetType(String) Then
				result = Nothing
			End If
		End If
		Return result
	End Function

End Module
