' Browses a registered server's accessible paths in a tree found in the template as PART_TreeView.
' A change of Server re-evaluates UpdateServerCommand and rebuilds the root node from the server's
' DirectoryLocation, FileExtensions and ShowOnlyFiles. Setting SelectedPath selects the node whose
' FullPath matches it. Selecting a node in the tree publishes that node's AccessiblePath through
' SelectedAccessiblePath but does not write SelectedPath. Every step that touches the tree does
' nothing until OnApplyTemplate has found it.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Crono.Sql

Namespace Controls
Public Class ControlRegisteredServerAccessiblePaths
    Inherits Control

    Public Shared ReadOnly AllowManagementCommandsProperty As DependencyProperty = DependencyProperty.Register("AllowManagementCommands", GetType(Boolean), GetType(ControlRegisteredServerAccessiblePaths))

    Public Shared ReadOnly ServerProperty As DependencyProperty = DependencyProperty.Register("Server", GetType(RegisteredServer), GetType(ControlRegisteredServerAccessiblePaths), New FrameworkPropertyMetadata(AddressOf OnServerPropertyChanged))
    Public Property AllowManagementCommands As Boolean
        Get
            Return GetValue(AllowManagementCommandsProperty)
        End Get
        Set
            SetValue(AllowManagementCommandsProperty, Value)
        End Set
    End Property
    Public Property Server As RegisteredServer
        Get
            Return GetValue(ServerProperty)
        End Get
        Set
            SetValue(ServerProperty, Value)
        End Set
    End Property

    ''' <summary>
    ''' The command's can-execute test reads Server, so bound buttons must be told to query it
    ''' again.
    ''' </summary>
    Private Shared Sub OnServerPropertyChanged(crsap As ControlRegisteredServerAccessiblePaths, e As DependencyPropertyChangedEventArgs)
        crsap.UpdateServerCommand.RaiseCanExecuteChanged()
        crsap.UpdateRootNode()
    End Sub

    ''' <summary>
    ''' The tree's root: the paths of the server's folder, with the extensions allowed (Nothing
    ''' without a server or before the template exists).
    ''' </summary>
    Private Sub UpdateRootNode()
        ' Server can be set before the template is applied; OnApplyTemplate calls this again once
        ' the tree exists.
        If _TreeView Is Nothing Then Return
        Dim location = Server?.DirectoryLocation
        ' FileExtensions and ShowOnlyFiles have no change callbacks, so changes to them take
        ' effect only on the next rebuild.
        _TreeView.NodoPadre = If(location Is Nothing, Nothing, New NodeServerAccessiblePaths(location, FileExtensions, ShowOnlyFiles))
    End Sub

    Private Shared ReadOnly IsUpdatingPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsUpdating", GetType(Boolean), GetType(ControlRegisteredServerAccessiblePaths), New FrameworkPropertyMetadata(False))
    Public Shared ReadOnly IsUpdatingProperty As DependencyProperty = IsUpdatingPropertyKey.DependencyProperty

    Public Property IsUpdating As Boolean
        Get
            Return GetValue(IsUpdatingProperty)
        End Get
        Protected Set(value As Boolean)
            SetValue(IsUpdatingPropertyKey, value)
            ' The command's can-execute test also reads IsUpdating, so each change is announced to
            ' it.
            UpdateServerCommand.RaiseCanExecuteChanged()
        End Set
    End Property

    Public Shared ReadOnly SelectedPathProperty As DependencyProperty = DependencyProperty.Register("SelectedPath", GetType(String), GetType(ControlRegisteredServerAccessiblePaths), New FrameworkPropertyMetadata(AddressOf OnSelectedPathPropertyChanged))
    Public Shared ReadOnly ShowOnlyFilesProperty As DependencyProperty = DependencyProperty.Register("ShowOnlyFiles", GetType(Boolean), GetType(ControlRegisteredServerAccessiblePaths))
    ''' <summary>
    ''' The default is a single-element array holding all, shared as one metadata default by every
    ''' instance.
    ''' </summary>
    Public Shared ReadOnly FileExtensionsProperty As DependencyProperty = DependencyProperty.Register("FileExtensions", GetType(IEnumerable(Of FileExtensions)), GetType(ControlRegisteredServerAccessiblePaths), New FrameworkPropertyMetadata({ValmeZo.FileExtensions.all}))
    Public Property SelectedPath As String
        Get
            Return GetValue(SelectedPathProperty)
        End Get
        Set
            SetValue(SelectedPathProperty, Value)
        End Set
    End Property
    Public Property ShowOnlyFiles As Boolean
        Get
            Return GetValue(ShowOnlyFilesProperty)
        End Get
        Set
            SetValue(ShowOnlyFilesProperty, Value)
        End Set
    End Property
    Public Property FileExtensions As IEnumerable(Of FileExtensions)
        Get
            Return GetValue(FileExtensionsProperty)
        End Get
        Set
            SetValue(FileExtensionsProperty, Value)
        End Set
    End Property

    ''' <summary>
    ''' A normal, writable registration kept private. The public setter throws, so only the SetValue
    ''' call in the selection handler writes it.
    ''' </summary>
    Private Shared ReadOnly SelectedAccessiblePathProperty As DependencyProperty = DependencyProperty.Register("SelectedAccessiblePath", GetType(AccessiblePath), GetType(ControlRegisteredServerAccessiblePaths))

    Shared Sub New()
        Dim mergedDict = New ResourceDictionary()
        mergedDict.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ControlRegisteredServerAccessiblePathsTemplate.xaml", UriKind.Absolute)
        Control.TemplateProperty.OverrideMetadata(GetType(ControlRegisteredServerAccessiblePaths), New FrameworkPropertyMetadata(mergedDict(GetType(ControlRegisteredServerAccessiblePaths))))
    End Sub

    Public Property SelectedAccessiblePath As AccessiblePath
        Get
            Return GetValue(SelectedAccessiblePathProperty)
        End Get
        Set(value As AccessiblePath)
            Throw New CronoException(String.Format(ValmeZo.Language.Literals.ThePropertyParameterIsReadOnly, "SelectedAccessiblePath"))
        End Set
    End Property

    Private Shared Sub OnSelectedPathPropertyChanged(crsap As ControlRegisteredServerAccessiblePaths, e As DependencyPropertyChangedEventArgs)
        crsap.OnSelectedPathChanged(e)
    End Sub
    Private Sub OnSelectedPathChanged(e As DependencyPropertyChangedEventArgs)
        If _TreeView IsNot Nothing Then
            ' Skips reselection when the tree already shows this path, for example when the path
            ' came from the user's own click.
            If SelectedPath.IsEqual((TryCast(_TreeView.SelectedItem, NodeServerAccessiblePath)?.FullPath)) = False Then
                UpdateSelectedPathOnTreeView()
            End If
        End If
    End Sub

    ''' <summary>
    ''' The command refreshes the root node in place; it does nothing when there is no tree or no
    ''' root. It can run only while a server is set and IsUpdating is False.
    ''' </summary>
    Private _UpdateServerCommand As New Comando(Sub() _TreeView?.NodoPadre?.Actualizar(), Function() Server IsNot Nothing AndAlso Not IsUpdating)
    Private _TreeView As TreeViewExtendido
    Public ReadOnly Property UpdateServerCommand As Comando
        Get
            Return _UpdateServerCommand
        End Get
    End Property

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        _TreeView = ExtensionesDeControl.FindTemplateElement(Of TreeViewExtendido)(Me, "PART_TreeView")
        AddHandler _TreeView.SelectedItemChanged, AddressOf OnTreeViewSelectedItemChanged
        ' The root is built before selection, so the node lookup below searches the current
        ' server's tree.
        UpdateRootNode()

        UpdateSelectedPathOnTreeView()
    End Sub
    Private Sub UpdateSelectedPathOnTreeView()
        If _TreeView IsNot Nothing Then
            ' Matches nodes by plain string equality between FullPath and SelectedPath.
            SelectNode(Of NodeServerAccessiblePath)(_TreeView, Function(node) node.FullPath = SelectedPath)
        End If
    End Sub

    Private Sub OnTreeViewSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        ' Becomes Nothing when nothing is selected or when the selected item is not a
        ' NodeServerAccessiblePath.
        SetValue(SelectedAccessiblePathProperty, TryCast(_TreeView.SelectedItem, NodeServerAccessiblePath)?.AccessiblePath)
    End Sub

End Class
End Namespace
