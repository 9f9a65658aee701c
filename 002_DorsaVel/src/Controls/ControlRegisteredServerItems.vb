Imports ValmeZo

Namespace Controls
''' <summary>
''' Tree of the catalogs or the reports (ItemKind) of a registered server. Selecting a file sets
''' SelectedItem; a double click, or a node's Open command, raises Open with that file.
''' </summary>
Public Class ControlRegisteredServerItems
    Inherits UserControl

    Public Shared ReadOnly ServerProperty As DependencyProperty = DependencyProperty.Register("Server", GetType(RegisteredServer), GetType(ControlRegisteredServerItems), New FrameworkPropertyMetadata(Nothing, AddressOf OnContentChanged))
    Public Shared ReadOnly ItemKindProperty As DependencyProperty = DependencyProperty.Register("ItemKind", GetType(RegisteredServerItemKind), GetType(ControlRegisteredServerItems), New FrameworkPropertyMetadata(RegisteredServerItemKind.Report, AddressOf OnContentChanged))
    Public Shared ReadOnly ShowReadOnlyMarkProperty As DependencyProperty = DependencyProperty.Register("ShowReadOnlyMark", GetType(Boolean), GetType(ControlRegisteredServerItems), New FrameworkPropertyMetadata(False, AddressOf OnContentChanged))
    Public Shared ReadOnly CatalogGuidFilterProperty As DependencyProperty = DependencyProperty.Register("CatalogGuidFilter", GetType(String), GetType(ControlRegisteredServerItems), New FrameworkPropertyMetadata(Nothing, AddressOf OnContentChanged))
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register("SelectedItem", GetType(IFileDefinition), GetType(ControlRegisteredServerItems), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault))

    Public Event Open(serverItem As IFileDefinition)

    Private ReadOnly Tree As New TreeViewExtendido

    Public Sub New()
        Content = Tree
        AddHandler Tree.SelectedItemChanged, AddressOf OnTreeSelectedItemChanged
        AddHandler Tree.MouseDoubleClick, AddressOf OnTreeDoubleClick
    End Sub

    Public Property Server As RegisteredServer
        Get
            Return GetValue(ServerProperty)
        End Get
        Set(value As RegisteredServer)
            SetValue(ServerProperty, value)
        End Set
    End Property

    Public Property ItemKind As RegisteredServerItemKind
        Get
            Return GetValue(ItemKindProperty)
        End Get
        Set(value As RegisteredServerItemKind)
            SetValue(ItemKindProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Read-only files are shown with the read-only mark in their name.
    ''' </summary>
    Public Property ShowReadOnlyMark As Boolean
        Get
            Return GetValue(ShowReadOnlyMarkProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowReadOnlyMarkProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' When set, only the files with this Guid are listed (and the folders that hold one).
    ''' </summary>
    Public Property CatalogGuidFilter As String
        Get
            Return GetValue(CatalogGuidFilterProperty)
        End Get
        Set(value As String)
            SetValue(CatalogGuidFilterProperty, value)
        End Set
    End Property

    Public Property SelectedItem As IFileDefinition
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(value As IFileDefinition)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Whether a file (not a folder) is listed: every file when no Guid filter is set, else only the one
    ''' whose Guid matches.
    ''' </summary>
    Public Function ShowFileDefinition(item As IFileDefinition) As Boolean
        If item Is Nothing Then Return False
        If CatalogGuidFilter.IsNullOrEmpty Then Return True
        Return String.Equals(item.Guid, CatalogGuidFilter, StringComparison.OrdinalIgnoreCase)
    End Function

    Public Sub RaiseOpen(item As IFileDefinition)
        SelectedItem = item
        RaiseEvent Open(item)
    End Sub

    ''' <summary>
    ''' Deletes the file after the user confirms, then refreshes the server's list and the tree.
    ''' </summary>
    Public Sub DeleteItem(item As ServerFileDefinition)
        If item Is Nothing OrElse Not item.AllowDelete Then Return
        If Not UserInteraction.Question(String.Format(ValmeZo.Language.Literals.AskWantDeleteTheReportParameterBetweenQuotes, item.NameWithoutOrderString)) Then Return
        Try
            item.Delete()
            If SelectedItem Is item Then SelectedItem = Nothing
            Server?.RefreshServerItemsAndSave(ItemKind)
            Recargar()
        Catch ex As Exception
            UserInteraction.Box(ex)
        End Try
    End Sub

    Private Shared Sub OnContentChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        DirectCast(d, ControlRegisteredServerItems).Recargar()
    End Sub

    ''' <summary>
    ''' Rebuilds the tree from the server's catalogs or reports.
    ''' </summary>
    Private Sub Recargar()
        Dim srv = Server
        If srv Is Nothing Then
            Tree.NodoPadre = Nothing
        ElseIf ItemKind = RegisteredServerItemKind.Catalog Then
            Tree.NodoPadre = If(srv.Catalogs Is Nothing, Nothing, New NodosCatalogDefinitions(Me, srv.Catalogs, ShowReadOnlyMark))
        Else
            Tree.NodoPadre = If(srv.Reports Is Nothing, Nothing, New NodosQueryReportDefinitions(Me, srv.Reports))
        End If
    End Sub

    Private Sub OnTreeSelectedItemChanged(sender As Object, e As RoutedPropertyChangedEventArgs(Of Object))
        Dim node = TryCast(Tree.SelectedItem, NodoServerItemBase)
        SelectedItem = node?.ServerItem
    End Sub

    Private Sub OnTreeDoubleClick(sender As Object, e As MouseButtonEventArgs)
        Dim node = TryCast(Tree.SelectedItem, NodoServerItemBase)
        If node IsNot Nothing Then RaiseOpen(node.ServerItem)
    End Sub

End Class
End Namespace
