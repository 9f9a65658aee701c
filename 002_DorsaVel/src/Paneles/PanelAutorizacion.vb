' Edits one IAuthorization's user name and access type, refusing to save until both are set.
' SelectionCommand calls the overridable SeleccionarUsuario, which does nothing in the base class.
' The Active Directory subclass overrides it to open a PanelActiveDirectory and copy the chosen
' name into UserName.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo
Imports Crono.Sql

Namespace Paneles
Public Class PanelAutorizacion : Inherits PanelBase

	''' <summary>
	''' Registered read-only, so bindings can read the command while only code holding the private
	''' key can set it, meaning this class and its subclasses through the protected setter.
	''' </summary>
	Private Shared ReadOnly SelectionCommandPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("SelectionCommand", GetType(ICommand), GetType(PanelAutorizacion), New FrameworkPropertyMetadata)
	Public Shared ReadOnly SelectionCommandProperty As DependencyProperty = SelectionCommandPropertyKey.DependencyProperty
	Public Property SelectionCommand As ICommand
		Get
			Return CType(GetValue(SelectionCommandProperty), ICommand)
		End Get
		Protected Set(value As ICommand)
			SetValue(SelectionCommandPropertyKey, value)
		End Set
	End Property
	<ModelProperty> Public Property Access As AccessType
	<ModelProperty> Public Property UserName As String

	Private Readonly Authorization As IAuthorization

	Public Sub New(auth As IAuthorization)
		MyBase.New(ValmeZo.Language.Literals.Authorization)
		Me.SelectionCommand = New Comando(Sub() Me.SeleccionarUsuario)
		Me.Authorization = auth

		' The DorsaVel assembly's dictionary must hold a ControlTemplate under the key "template",
		' which becomes this panel's template.
		Dim resourceDictionary As New ResourceDictionary With {
			.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/PanelAutorizacionTemplate.xaml")
			}
		Me.Resources.MergedDictionaries.Add(resourceDictionary)
		Me.Template = CType(resourceDictionary("template"), ControlTemplate)

		Me.IsHeightSizable = False
		Me.Padding = New Thickness(10)
		Me.StartSize = New Size(395, 160)
		Me.EstablecerViewModel(auth, False)
		Me.AcceptIconVisible = False
	End Sub

	Public Overrides Function GuardarCambios() As Boolean
		If String.IsNullOrEmpty(Me.UserName) Then
			UserInteraction.Box(ValmeZo.Language.Literals.YouMustSpecifyUserOrGroup)
			Return False
		ElseIf Me.Access = 0 Then
			UserInteraction.Box(ValmeZo.Language.Literals.YouMustSelectAnAuthorizationType)
			Return False
		Else
			Return MyBase.GuardarCambios()
		End If
	End Function

	''' <summary>
	''' The base version does nothing, so the selection command has no effect unless a subclass
	''' overrides this method.
	''' </summary>
	Protected Overridable Sub SeleccionarUsuario()
	End Sub

End Class

Public Class PanelAutorizacionDesdeActiveDirectory : Inherits PanelAutorizacion

	Public Sub New(auth As IAuthorization)
		MyBase.New(auth)
	End Sub

	Protected Overrides Sub SeleccionarUsuario()
		' Passing Nothing makes the picker bind to its own properties instead of to an existing
		' user.
		Dim panel As New PanelActiveDirectory(Nothing)
		If VentanaBase.MostrarVentana(panel) Then
			Me.UserName = panel.Name
			' UserName was assigned directly on the panel, so the Clon data context is told that
			' its properties may have changed.
			CType(Me.DataContext, Clon).NotifySomePropertiesMightHaveChanged
		End If
	End Sub

End Class
End Namespace
