' Edits global settings held in Config.Common: connections, registered servers, the environment
' and properties marked ModelProperty. The constructor copies them into panel properties, and the
' window edits only those copies. GuardarCambios writes them back and saves the configuration. It
' refreshes localized strings only when the interface language differs from the language at
' opening.
Imports DevExpress.Mvvm
Imports ValmeZo
Imports ValmeZo.Config
Imports System.ComponentModel
Imports ValmeZo.Model
Imports WpfLocalization
Imports Crono.Sql

Namespace Paneles
Public Class PanelGlobalOptions
	Inherits PanelBase

#Region "Propiedades"
  Public Property SelectedView As PanelGlobalOptionsViews
  Public Property Connections As Objectmodel.ObservableCollection(Of Sql.IDataSource)
  Public Property Servers As Objectmodel.ObservableCollection(Of Common.RegisteredServer)
  <ModelProperty>
	Public Property LocalCubesFolder As IO.DirectoryInfo
	Public Property Environment As IEngineContext
	<ModelProperty>
	Public Property InterfaceLanguage As Languages
  <ModelProperty>
  Public Property AutoUpdate As Boolean
  Private ReadOnly _InitialLanguage As Languages
  Private _DefaultView As PanelGlobalOptionsViews
#End Region

#Region "Constructores"
  Private Sub New(view As PanelGlobalOptionsViews)
    MyBase.New(ValmeZo.Language.Literals.GeneralOptions)
    ' New collections are built from the config lists, so adding or removing entries leaves
    ' Config.Common unchanged until GuardarCambios assigns these collections back.
    Connections = New ObjectModel.ObservableCollection(Of IDataSource)(Config.Common.Connections.EmptyIfNull)
    Servers = New ObjectModel.ObservableCollection(Of RegisteredServer)(Config.Common.Servers.EmptyIfNull)
    Environment = Config.Common.Environment?.CronoClone
    ' Environment comes from CronoClone of the configured environment, or from a new EngineContext
    ' when none is configured.
    If Environment Is Nothing Then Environment = New EngineContext
    _DefaultView = view
    InitializeComponent
    StartSize = New System.Windows.Size(600, 576)
    EstablecerViewModel(Config.Common, False)
    ' This is read after EstablecerViewModel has run, so it holds the language shown at opening
    ' for the comparison in GuardarCambios.
    _InitialLanguage = InterfaceLanguage
    AcceptIconVisible = False
  End Sub
  Private Sub OnLoaded() Handles Me.Loaded
    ' The requested view is applied on Loaded, after the window is built, and then bindings are
    ' told that properties may have changed.
    SelectedView = _DefaultView
    ExtensionesDeFrameworkElement.NotifySomePropertiesMightHaveChanged(Me)
  End Sub
  Public Shared Function Show(view As PanelGlobalOptionsViews) As Boolean
    Return VentanaBase.MostrarVentana(New PanelGlobalOptions(view))
  End Function
  Public Overrides Function GuardarCambios() As Boolean
    MyBase.GuardarCambios
    Config.Common.Environment = Environment
    Config.Common.Connections = Connections
    Config.Common.Servers = Servers
    Config.Common.Save
    ' Reloading localized values only on a language change avoids a refresh when the language is
    ' the same.
    If _InitialLanguage <> InterfaceLanguage Then
      LocalizationManager.UpdateValues
    End If
    Return True
  End Function
#End Region


End Class
End Namespace
