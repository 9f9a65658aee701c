Imports Sydadex.Sql
Imports System.Runtime.CompilerServices

<SDL("CUBE ITEM")>
Public Class CubeItem
	Implements ICubeItem
	''' <summary>
	''' Identificador del elemento de cubo
	''' </summary>
	Public Property Guid As String = Maths.CreateGuid(8) Implements ICubeItem.Guid

	''' <summary>
	''' Determina si el cubo gestiona automáticamente el nombre de la expresión. Sólo tiene sentido si el elemento es una medida y define una expresión
	''' </summary>
	Public Property AutomaticName As Boolean Implements ICubeItem.AutomaticName
		Get
			' Folders never use automatic naming, so their Name is always the stored value.
			If Me.IsFolder Then
				Return False
			Else
				Return _AutomaticName
			End If
		End Get
		Set(value As Boolean)
			_AutomaticName = value
		End Set
	End Property
	''' <summary>
	''' Defaults to True, so non-folder items take their Name from Expression until this is turned
	''' off.
	''' </summary>
	Private _AutomaticName As Boolean = True

	''' <summary>
	''' Expresión controladora del elemento de cubo. Sólo tiene sentido que no sea nula si el elemento es una medida
	''' </summary>
	Public Property Expression As IExpression Implements ICubeItem.Expression

	Public Property Name As String Implements ICubeItem.Name
		Get
			' While this is True, an assigned name is kept but not returned, and Expression must
			' not be Nothing.
			If Me.AutomaticName Then
				Return Expression.AutomaticNameForCubeItem
			Else
				Return _Name
			End If
		End Get
		Set(value As String)
			_Name = value
		End Set
	End Property
	Private _Name As String

	Public Property Subitems As List(Of ICubeItem) Implements ICubeItem.Subitems

	Public Sub New()

	End Sub

	Public Sub New(businessItem As ICommonBusinessItem)
		If Not businessItem.EsCarpeta Then
			Expression = businessItem.NameWithGuid.ToExpression(businessItem.Catalog)
		End If
		' Stored for folders and for when automatic naming is later switched off.
		Name = businessItem.Name
		AutomaticName = True
		' Leaf items keep Subitems as Nothing, not an empty list.
		If Not businessItem.Items.IsNullOrEmpty Then
			Subitems = New List(Of ICubeItem)
			For Each item In businessItem.Items
				Subitems.Add(New CubeItem(item))
			Next
		End If
	End Sub

	''' <summary>
	''' Determine if this cubeItem implies a table column
	''' </summary>
	Public Function IsMeasure() As Boolean
		Return Expression IsNot Nothing AndAlso Expression.IsMeasure
	End Function

	Public Iterator Function AllItems() As IEnumerable(Of CubeItem)
		' Parent comes before its children. Every subitem must be a CubeItem.
		Yield Me
		If Subitems IsNot Nothing Then
			For Each item As CubeItem In Subitems
				For Each subItem In item.AllItems
					Yield subItem
				Next
			Next
		End If
	End Function
End Class
