' Shows a folder's engine context beside the context it inherits from its parent folder, and saves
' the edited context only when the window is accepted. The second Show overload displays a given
' context against an empty parent and saves nothing.
Imports System.IO
Imports System.Windows
Namespace Paneles
Public Class PanelFolderProperties
	Inherits PanelBase

#Region "Propiedades"
  Public ReadOnly Property ParentProperties As ValmeZo.IEngineContext
  Public ReadOnly Property OwnProperties As ValmeZo.IEngineContext
#End Region

#Region "Construtores"
  Private Sub New(ownProperties As ValmeZo.IEngineContext, parentProperties As ValmeZo.IEngineContext)
    MyBase.New(Common.Language.Literals.FolderProperties)
    InitializeComponent
    _OwnProperties = ownProperties
    _ParentProperties = parentProperties
    ' The width starts at 700, and the height is pinned to MinHeight because height resizing is
    ' turned off.
    StartSize = new Size(700, MinHeight)
    IsHeightSizable = False
    DataContext = New Clon(Me)
  End Sub
  Public Shared Sub Show(folder As DirectoryInfo)
    Dim parentProperties = folder.Parent.EngineContext(Nothing)
    ' A folder without its own header starts from a new empty EngineContext, so the panel always
    ' has a context to edit.
    Dim ownProperties = folder.OwnEngineContextHeader.IfIsNull(New ValmeZo.EngineContext)
    Dim form = New PanelFolderProperties(ownProperties, parentProperties)
    if VentanaBase.MostrarVentana(form) Then
      folder.SaveObject(form.OwnProperties)
    End If
  End Sub
  Public Shared Sub Show(engine As Common.EngineContext)
    VentanaBase.MostrarVentana(New PanelFolderProperties(engine, New Common.EngineContext))
  End Sub
#End Region

End Class
End Namespace
