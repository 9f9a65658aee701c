' Base class for the application's tabs. Each tab's header is bound to its view model's name.
' Single and bulk closes both go through CloseTab, which asks the PreviewClosing handlers, removes
' the tab from its owner, clears the view model's resources and refreshes the main save-all
' command. The bulk methods choose tabs by EstaModificado and DebeGuardarse and close them one at
' a time, so handlers can keep some tabs open while the rest close.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports Sydadex.Etl.ViewModels
Imports DorsaVel
Imports DorsaVel.Controls
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Docking

Namespace View
Public MustInherit Class TabBase
    Inherits SydadexTabItem


    Public Shared ReadOnly TitleProperty As DependencyProperty = _
   DependencyProperty.Register("Title", GetType(String), GetType(TabBase))

    Protected Sub New()
        BotonesAcciones = New List(Of BarItem)
        ' The header shows the view model's name (its DataContext, a TabViewModelBase).
        SetBinding(HeaderProperty, New System.Windows.Data.Binding(NameOf(TabViewModelBase.Nombre)))
    End Sub
#Region "Properties"

    Public Property Title As String
        Get
            Return GetValue(TitleProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to True. An override returning False puts the tab in CerrarTodosLosNoGuardables and
    ''' keeps it out of CerrarTodosLosGuardados.
    ''' </summary>
    Public Overridable Function DebeGuardarse() As Boolean
        Return True
    End Function

    Public Property BotonesAcciones As IEnumerable(Of BarItem)

#End Region

#Region "MetodosPrivados"
    ''' <summary>
    ''' Every item is later cast to TabBase, so the owner must hold only TabBase items.
    ''' </summary>
    Private Function Tabs() As ItemCollection
        Return CType(Me.Owner, ItemsControl)?.Items
    End Function

    Private Function TabsHermanos() As IEnumerable(Of TabBase)
        ' ToList takes a snapshot, because closing removes items from the live collection being
        ' walked.
        Return Tabs().Cast(Of Object)().Select(Function(t) CType(t, TabBase)).Where(Function(t) Not t Is Me).Select(Function(t) t).ToList()
    End Function

    Friend Sub CerrarTodosMenosEste()
        Dim hermanos = TabsHermanos()
        Dim sinModificar = hermanos.Where(Function(t) Not t.EstaModificado()).ToList()
        ' Unmodified siblings close before the modified ones. Both groups use mode All, so the
        ' order is the only difference.
        Dim modificados = hermanos.Except(sinModificar).ToList()
        CerrarTabs(sinModificar, TabCloseMode.All)
        CerrarTabs(modificados, TabCloseMode.All)
    End Sub

    Friend Sub CerrarTodosLosGuardados()
        ' This tab is included too when it is saveable and has no pending changes.
        CerrarTabs(Tabs().Cast(Of Object)().Select(Function(t) CType(t, TabBase)) _
             .Where(Function(t) t.DebeGuardarse() AndAlso Not t.EstaModificado()).ToList(), TabCloseMode.AllSaved)
    End Sub

    Friend Sub CerrarTodosLosNoGuardables()
        CerrarTabs(Tabs().Cast(Of Object)().Select(Function(t) CType(t, TabBase)) _
             .Where(Function(t) Not t.DebeGuardarse()).ToList(), TabCloseMode.AllTemporal)
    End Sub

    Friend Sub CerrarTodos()
        CerrarTabs(Tabs().Cast(Of Object)().Select(Function(t) CType(t, TabBase)).ToList(), TabCloseMode.All)
    End Sub
#End Region
    ''' <summary>
    ''' Raised before each tab closes. Every handler gets the same args, so a Cancel set by one
    ''' handler stays unless a later handler resets it.
    ''' </summary>
    Public Event PreviewClosing(sender As TabBase, e As TabClosingEventArgs)

    ''' <summary>
    ''' Asks the handlers with mode Specific but closes nothing.
    ''' </summary>
    Public Function SePuedeCerrar() As Boolean
        Return CanCloseTab(TabCloseMode.Specific)
    End Function


    Private Function CanCloseTab(mode As TabCloseMode) As Boolean
        Dim args As New TabClosingEventArgs() With {.CloseMode = mode}
        RaiseEvent PreviewClosing(Me, args)
        Return Not args.Cancel
    End Function


    Public Sub Cerrar()
        CloseTab(TabCloseMode.Specific)
    End Sub

    Private Sub CloseTab(mode As TabCloseMode)
        If CanCloseTab(mode) Then
            ' Fetched before RemoveTabItem, while the tab is still in its owner.
            Dim mainViewModel = Me.MainViewModel()
            Owner.RemoveTabItem(Me)
            If TypeOf DataContext Is TabViewModelBase Then CType(DataContext, TabViewModelBase).ClearResources()

            mainViewModel.GuardarTodoCommand.RaiseCanExecuteChanged()
            Me.Finalize()
        End If
    End Sub

    Private Shared Sub CerrarTabs(tabs As List(Of TabBase), [mode] As TabCloseMode)
        tabs.ForEach(Sub(t) t.CloseTab(mode))
    End Sub

    ''' <summary>
    ''' Sets the close order in CerrarTodosMenosEste and the saved filter, and is the CanExecute of
    ''' the view model's save command.
    ''' </summary>
    Public MustOverride Function EstaModificado() As Boolean

    ''' <summary>
    ''' The header's menu holds the view model's commands: those of its file (save as, rename,
    ''' delete, copy names...) and its own, then closing this tab or the others.
    ''' </summary>
    Private Sub OnDataContextChanged() Handles Me.DataContextChanged
        Dim vm = TryCast(DataContext, TabViewModelBase)
        If vm Is Nothing Then Exit Sub
        Dim file = TryCast(vm, FileViewModel)
        Dim commands As New List(Of Comando)
        If file IsNot Nothing Then
            commands.AddRange({file.GuardarComoCommand, file.RenombrarCommand, file.AutoRenombrarCommand, file.RecargarDesdeDiscoCommand, file.EliminarCommand, Nothing,
                               file.CopiarNombreArchivoCommand, file.CopiarNombreCompletoArchivoCommand, file.CopiarRutaArchivoCommand, file.AbrirUbicacionCommand, file.OpenWithTextEditorCommand, Nothing})
            ' Custom commands come after the file commands and get their own trailing Nothing.
            ' When CustomCommands is Nothing, neither is added.
            If file.CustomCommands IsNot Nothing Then commands.AddRange(file.CustomCommands.Concat({Nothing}))
        End If
        commands.AddRange({vm.CerrarCommand, vm.CerrarTodosMenosEsteCommand, vm.CerrarTodosLosGuardadosCommand, vm.CerrarTodosLosNoGuardablesCommand, vm.CerrarTodosCommand})
        HeaderContextMenu = DXFunctions.CrearPopUpMenu(commands)
    End Sub

End Class
End Namespace
