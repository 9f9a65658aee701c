' Holds a named menu page with its list of options and the option currently selected; each option
' carries its text, subtext, image, content and an optional command, which the constructor does
' not set.
Imports System.Windows.Media

Namespace Controls
	Public MustInherit Class Pagina

		Public Property MenuName As String
		Public Property MenuOptions As New List(Of MenuOption)
		Public Property OpcionSeleccionada As MenuOption

		Public Sub New(ByVal name As String)
			MenuName = name
		End Sub

	End Class

	Public Class MenuOption
		Public Property Texto As String
		Public Property SubTexto As String
		Public Property Imagen As ImageSource
		Public Property Contenido As Object
		Public Property Comando As Comando

		Public Sub New(ByVal t As String, ByVal st As String, ByVal img As ImageSource, ByVal c As Object)

			Texto = t
			SubTexto = st
			Imagen = img
			Contenido = c

		End Sub


	End Class

End Namespace
