' Wraps an ApiService so that each get, post, put and delete call also passes the User stored
' here. The catalog-only constructor builds a fresh ApiService and leaves User as Nothing, so
' calls made through it carry no user. Post and Put are protected, so only derived services can
' send bodies.
Imports System.Collections.Generic, System.Net.Http, System.Security.Claims, Sydadex.Sql

Public Class UserApiService
	''' <summary>
	''' Settable after construction, and each later call reads its current value.
	''' </summary>
	Public Property User As AuthenticatedUser
	Protected Property Api As ApiService

	Sub New(cat As ICommonCatalog)
		Me.New(New ApiService(cat), Nothing)
	End Sub

	Sub New(api As ApiService, user As AuthenticatedUser)
		Me.Api = api
		Me.User = user
	End Sub

	''' <summary>
	''' Catalog and DataSource read through Api on each access, so they follow whatever Api
	''' currently holds.
	''' </summary>
	Public ReadOnly Property Catalog As ICommonCatalog
		Get
			Return Api.Catalog
		End Get
	End Property

	Function GetObject(Of T)(path As String, Optional filter As Object = Nothing) As T
		Return Api.GetObject(Of T)(path:=path, user:=User, filter:=filter)
	End Function

	Function GetObjectArray(Of T)(path As String, Optional filter As Object = Nothing) As IEnumerable(Of T)
		Return Api.GetObjectArray(Of T)(path:=path, user:=User, filter:=filter)
	End Function

	Protected Function [Post](Of T)(path As String, obj As T) As String
		Return Api.Post(path:=path, obj:=obj, user:=User)
	End Function

	Protected Function Put(Of T)(path As String, obj As T) As String
		Return Api.Put(Of T)(path:=path, obj:=obj, user:=User)
	End Function

	Function Delete(path As String) As String
		Return Api.Delete(path:=path, user:=User)
	End Function


	''' <summary>
	''' Goes one level further than Catalog and returns the catalog's own DataSource.
	''' </summary>
	Public ReadOnly Property DataSource As DatasourceSqlServer
		Get
			Return Api.Catalog.DataSource
		End Get
	End Property
End Class
