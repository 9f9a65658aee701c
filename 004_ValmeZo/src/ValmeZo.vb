' Turns a query result into an XML HTTP response, and checks and obtains OAuth tokens against a
' Cognito user pool. XmlFile runs its Data query with the given EngineContext and builds a Root
' element holding one child per row, which GetResponse returns. CognitoUserPool derives its issuer
' URL and key-set address from the pool id, and AuthenticationIssuer downloads that key set on
' first use and caches it for token checks. CognitoApplicationClient holds such a pool, hands
' token checks to it, and posts form requests to the pool's hosted domain to exchange login codes
' and refresh tokens.
Imports System
Imports System.Collections.Generic
Imports System.IO
Imports System.Linq
Imports System.Net.Http
Imports System.Text
Imports System.Text.Json
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Serialization
Imports CodePagesEncodingProvider = System.Text.CodePagesEncodingProvider
Imports System.Globalization
Imports System.Text.Encodings.Web
Imports Sydadex.Sql
Imports System.Net.Http.Headers
Imports System.Data
Imports System.Reflection.Emit
Imports Microsoft.AspNetCore.Http
Imports Microsoft.IdentityModel.Tokens
Imports System.Threading.Tasks

<SDL("XML")>
Public Class XmlFile
	Implements IHttpResponseCreator

	Public Property Culture As CultureInfo = CultureInfo.InvariantCulture
	Public Property Data As ISydadexConsulta

	Public Function GetTable(engine As EngineContext) As DataTable
		Return Data.Execute(engine)
	End Function

	Public Function XDocument(engine As EngineContext) As XDocument
		Dim tabla = GetTable(engine)
		Dim xdoc As New XDocument
		Dim xraiz = xdoc.AddElement("Root")
		For Each r As DataRow In tabla.Rows
			' Encoding turns table names that are not legal XML names into legal ones, such as
			' "Order Lines" becoming "Order_x0020_Lines". Every row element shares this name.
			Dim id = XmlConvert.EncodeName(tabla.TableName)
			Dim xreg = xraiz.AddElement(id)
			For Each c As DataColumn In tabla.Columns
				Dim idc = XmlConvert.EncodeName(c.ColumnName)
				Dim xcol = xreg.AddElement(idc)
				' A null value still gets its element, just without text, so each row element has
				' one child per column, in column order.
				If r.IsNull(c) = False Then
					xcol.AddText(r.ToInvariant(c, Culture))
				End If
			Next
		Next
		Return xdoc
	End Function

	Public Function GetResponse(path As PathString, engine As EngineContext) As HttpResponseMessage Implements IHttpResponseCreator.GetResponse
		Return XDocument(engine).ToXmlResponseMessage
	End Function
End Class

Public MustInherit Class AuthenticationIssuer
	Public ReadOnly IssuerUrl As String
	Public ReadOnly PublicKeyUri As Uri
	Protected _PublicKey As JsonWebKeySet

	Public Sub New(issuer As String, publicKey As Uri)
		IssuerUrl = issuer
		PublicKeyUri = publicKey
	End Sub

	Public ReadOnly Property PublicKey As JsonWebKeySet
		Get
			' The key set is fetched only once and then reused. If the download or parsing throws,
			' nothing is cached, so the next access tries again.
			If _PublicKey Is Nothing Then
				Dim json = PublicKeyUri.DownloadString(0)
				_PublicKey = New JsonWebKeySet(json)
			End If
			Return _PublicKey
		End Get
	End Property

	Public Overridable Function IsValid(token As String) As Boolean
		If token Is Nothing Then Return False
		Return JsonWebTokens.IsValidToken(token, IssuerUrl, PublicKey)
	End Function

	Public Function IsValid(token As WebToken) As Boolean
		' A missing WebToken or access token becomes Nothing, which the overload above rejects.
		Return IsValid(token?.AccessToken)
	End Function

End Class

Public MustInherit Class CognitoApplicationClient
	Private ReadOnly Property UserPool As CognitoUserPool
	Public Property ClientId As String
	Public Property ClientSecret As String
	Public Property LogoutCallback As Uri
	Public Property LoginCallback As Uri
	Public MustOverride Function Authenticate() As Task(Of WebToken)
	Public MustOverride Function ReadToken() As WebToken

	Public Sub New(userPool As Object)
		' Passing any non-null object that is not a CognitoUserPool throws InvalidCastException
		' here.
		_UserPool = DirectCast(userPool, CognitoUserPool)
	End Sub

	Public ReadOnly Property CognitoUri As Uri
		Get
			Return UserPool.CognitoUri
		End Get
	End Property

	Public Function IsValid(token As String) As Boolean
		If token Is Nothing Then Return False
		Return UserPool.IsValid(token)
	End Function

	Public Function IsValid(token As WebToken) As Boolean
		If token?.AccessToken Is Nothing Then Return False
		' The ID token is optional, but if one is present it must pass before the access token is
		' checked.
		If token.IdToken IsNot Nothing AndAlso IsValid(token.IdToken) = False Then Return False
		Return IsValid(token.AccessToken)
	End Function

	Public Function Refresh(refreshToken As String) As WebToken
		Dim url = CognitoUri.CombineUrl("oauth2/token")
		Dim d As New Dictionary(Of String, String) From {
			{"grant_type", "refresh_token"}, {"client_id", ClientId}, {"refresh_token", refreshToken}
		}
		' The client secret is sent only when one is set.
		If ClientSecret IsNot Nothing Then
			d.Add("client_secret", ClientSecret)
		End If
		Return New WebToken(url.PostFormUrlEncoded(Of JsonElement)(d))
	End Function

	Public ReadOnly Property LoginUri As Uri
		Get
			Dim params As New Dictionary(Of String, String) From {
				{"client_id", ClientId},
				{"response_type", "code"},
				{"scope", "email openid phone"},
				{"redirect_uri", LoginCallback.ToString}
			}
			' This asks for the authorization-code flow. The same LoginCallback is sent as
			' redirect_uri when the code is exchanged in GetTokenFromCodeAsync.
			Return CognitoUri.CombineUrl("login").AddQuery(params)
		End Get
	End Property

	Public ReadOnly Property LogoutUri As Uri
		Get
			Return CognitoUri.CombineUrl("logout").AddQuery("client_id", ClientId).AddQuery("logout_uri", LogoutCallback.ToString)
		End Get
	End Property

	Public Function GetTokenFromCode(code As String) As WebToken
		' This blocks on the async call, so a failure surfaces wrapped in an AggregateException.
		Return GetTokenFromCodeAsync(code).Result
	End Function

	Public Async Function GetTokenFromCodeAsync(code As String) As Task(Of WebToken)
		Dim d As New Dictionary(Of String, String) From {
			{"grant_type", "authorization_code"},
			{"client_id", ClientId},
			{"code", code},
			{"redirect_uri", LoginCallback.ToString}
		}
		If ClientSecret IsNot Nothing Then
			d.Add("client_secret", ClientSecret)
		End If
		Dim res = Await CognitoUri.CombineUrl("oauth2/token").PostFormUrlEncodedAsync(Of JsonElement)(d)
		Dim token As New WebToken(res)
		' A reply without an access token gives Nothing instead of an empty token.
		If token.AccessToken Is Nothing Then Return Nothing
		Return token
	End Function

End Class

Public Class CognitoUserPool
	Inherits AuthenticationIssuer

	Public ReadOnly Property UserPoolId As String
	Public ReadOnly Property UserPoolName As String
	Public Property Region As String
	Public Property RedirectUri As Uri

	Public Sub New(name As String, poolId As String)
		Me.New(GetIssuerUrl(poolId))
		_UserPoolName = name
		_UserPoolId = poolId
	End Sub

	Private Sub New(issuer As Uri)
		MyBase.New(issuer.ToString, issuer.CombineUrl(".well-known/jwks.json"))
		' Region only shapes the hosted-domain URI. It defaults to eu-west-1 whatever region the
		' pool id holds.
		Region = "eu-west-1"
	End Sub

	Private Shared Function GetIssuerUrl(poolId As String) As Uri
		Dim poolRegion = poolId.Split("_").First
		Return $"https://cognito-idp.{poolRegion}.amazonaws.com/{poolId}".ToUri
	End Function

	Public ReadOnly Property CognitoUri As Uri
		Get
			Return $"https://{UserPoolName}.auth.{Region}.amazoncognito.com".ToUri
		End Get
	End Property

End Class
