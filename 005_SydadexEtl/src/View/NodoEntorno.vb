' Tree nodes for a project's ETL environments: a folder that lists them and opens the environment
' manager, and one node per environment. Each environment node offers select, properties,
' duplicate, default toggle and delete, and the commands that change stored data call TrySave on
' the project. The icon shows whether the environment is the default, so toggling that flag
' refreshes the icons of every sibling environment node, and the text follows the environment's
' name.
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Language.Literals
Imports DorsaVel
Imports DorsaVel.Paneles

Namespace View
Class NodoEntornos
	Inherits NodoCarpeta

	Private ReadOnly Proyecto As Proyecto
	Private ReadOnly AdministrarCommand As Comando = New Comando(ManageEnvironments, Sub() PanelAdministradorEntornos.Mostrar(Proyecto))
	Private ReadOnly NuevoEntornoCommand As Comando = New Comando(NewEnvironment, Sub() PanelAdministradorEntornos.NuevoEntorno(Proyecto))

	Public Sub New(p As Proyecto)
		Proyecto = p
		Texto = Environments
		' Each node also gets the environment list itself, so it can duplicate entries and change
		' the active environment.
		ConstructorNodos = Function(o) New NodoEntorno(p.Entornos, o, p)
		ObtenedorHijos = Function(o) Proyecto.Entornos
		Comandos = {AdministrarCommand, NuevoEntornoCommand}
	End Sub
End Class

Public Class NodoEntorno
	Inherits Nodo

	Public ReadOnly Entorno As EtlEnvironment
	Private ReadOnly Entornos As EtlEnvironments
	Private ReadOnly Project As Proyecto

	Private ReadOnly PropiedadesEntornoCommand As Comando = New Comando(Properties, AddressOf ShowProperties)
	Private ReadOnly DuplicarCommand As Comando = New Comando(DuplicateEnvironment, Sub()
																		Entornos.Duplicar(Entorno)
																		Project.TrySave()
																	End Sub)
	Private ReadOnly EliminarCommand As Comando = New Comando(Delete, Sub()
															   Entorno.EliminarEntorno()
															   Project.TrySave()
														   End Sub) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")}
	''' <summary>
	''' The first function reports the current IsDefault value, and invoking the command toggles it
	''' through AlternateIsDefault.
	''' </summary>
	Private ReadOnly DefaultEnvironmentCommand As Comando = New Comando(DefaultEnvironment, Function() Entorno.IsDefault, AddressOf AlternateIsDefault, Function() True)
	Private ReadOnly SeleccionarCommand As Comando = New Comando(_Select, AddressOf AlternateActive)

	Public Sub New(envs As EtlEnvironments, env As EtlEnvironment, proj As Proyecto)
		Entorno = env
		Entornos = envs
		Project = proj
		Comandos = {SeleccionarCommand, PropiedadesEntornoCommand, DuplicarCommand, DefaultEnvironmentCommand, EliminarCommand}
		Dropable = False
		ComandoDobleClick = PropiedadesEntornoCommand
		RefreshIcon()
		RefreshName()
		' This keeps the text in sync when the environment is renamed elsewhere; the event holds only
		' a weak reference to this node.
		Dim nodoDebil As New WeakReference(Of NodoEntorno)(Me)
		AddHandler Entorno.NameChanged, Sub()
											Dim n As NodoEntorno = Nothing
											If nodoDebil.TryGetTarget(n) Then n.RefreshName()
										End Sub
	End Sub

	Private Sub ShowProperties()
		' The name and the sibling icons are refreshed only when the properties window returns
		' True.
		If VentanaBase.MostrarVentana(New PanelEntorno(Entorno, Project)) Then
			RefreshIconsAllSiblingNodes()
			RefreshName()
		End If
	End Sub

	Private Sub RefreshName()
		Texto = Entorno.Name
	End Sub

	Private Sub RefreshIcon()
		If Entorno.IsDefault Then
			Icono = CType(Recursos.BitmapImage("Resources/img/16x16/data_new.png"), ImageSource)
		Else
			Icono = ImagenesArbol.IcoDatabase
		End If
	End Sub

	Public Sub AlternateActive()
		' Choosing the environment that is already active clears the selection, so the command
		' switches between this environment and none.
		If Entornos.EntornoActivo Is Entorno Then
			Entornos.EntornoActivo = Nothing
		Else
			Entornos.EntornoActivo = Entorno
		End If
	End Sub

	Private Sub AlternateIsDefault()
		Entorno.IsDefault = Not Entorno.IsDefault
		Project.TrySave()
		' Saving happens before the icons refresh, and siblings are refreshed too, because each
		' one re-reads its own IsDefault.
		RefreshIconsAllSiblingNodes()
	End Sub

	Private Sub RefreshIconsAllSiblingNodes()
		' Every NodoEntorno under the real parent, this one included, recalculates its icon.
		PadreReal().SubNodos(Of NodoEntorno)().ForEach(Sub(n) n.RefreshIcon())
	End Sub

End Class
End Namespace
