' Lists host network credentials, each drawn as a 16-pixel earth icon with its host name beside
' it. The shared constructor registers the control template and an item template built in code.
' New and edited entries both go through the credential panel; a cancelled panel yields Nothing.
Imports System.Windows
Imports System.Windows.Data
Imports ValmeZo

Namespace Controls
	Public Class ListViewNetworkCredentials
		Inherits ListViewBase(Of HostNetworkCredentials)

		Shared Sub New()

			ListViewBase(Of HostNetworkCredentials).OverrideTemplate(GetType(ListViewNetworkCredentials))

			Dim Img As New FrameworkElementFactory(GetType(ImagenConTexto))
			Img.SetValue(ImagenConTexto.ImageSourceProperty, Recursos.BitmapImage("/Resources/img/16x16/earth.png"))
			Img.SetValue(ImagenConTexto.ImageSizeProperty, 16R)
			' The binding path is resolved against each list item, so it shows the host name held
			' by the item's Host.
			Img.SetValue(ImagenConTexto.TextProperty, New Binding("Host.Host"))
			Dim ItemTemplate As New DataTemplate()
			ItemTemplate.VisualTree = Img

			ListViewBase(Of HostNetworkCredentials).ItemTemplatePropertyKey.OverrideMetadata(GetType(ListViewNetworkCredentials), New FrameworkPropertyMetadata(ItemTemplate))

		End Sub

		Public Overrides ReadOnly Property Caption As String

			Get
				Return ValmeZo.Language.Literals.NetworkCredentials
			End Get

		End Property

		Protected Overrides Function CreateNewItem() As HostNetworkCredentials

			' A new entry reuses the edit path, so it is returned only if the panel is confirmed;
			' otherwise the result is Nothing.
			Return EditItem(New HostNetworkCredentials)

		End Function

		Protected Overrides Function EditItem(ByVal item As HostNetworkCredentials) As HostNetworkCredentials

			If Paneles.PanelNetworkCredential.Show(item) Then
				' A duplicate only raises a warning and the item is still returned. A match among the
				' other entries in DataTarget means another entry shares this host name.
				If DataTarget.Where(Function(credential) credential IsNot item AndAlso credential?.Host?.Host = item.Host.Host).Count > 0 Then
					UserInteraction.Box(String.Format(ValmeZo.Language.Literals.ItExistsMoreThanOneCredentialForHostParameter, item.Host.Host))
				End If
				Return item
			Else
				Return Nothing
			End If

		End Function

	End Class
End Namespace
