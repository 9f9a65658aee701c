' Displays a recent-files list split into pinned and unpinned views, both filtered the same way.
' Setting ItemsSource builds default collection views over the source's Pinned and Unpinned
' collections and installs ExecuteFilter on both. Later changes to Filter or ShowRemoteRecentFiles
' reinstall it so the views re-evaluate their items. ExecuteFilter combines the caller's Filter
' with a rule that hides remote files unless ShowRemoteRecentFiles is True.
' RemoveRecentFileCommand removes an entry and then tells the user.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports System.Windows.Media
Imports ValmeZo

Namespace Controls
Public Class ControlArchivosRecientes
    Inherits UserControl

    Public Shared ReadOnly ImageSourceProperty As DependencyProperty = DependencyProperty.Register(NameOf(ImageSource), GetType(ImageSource), GetType(ControlArchivosRecientes))
    Public Shared ReadOnly ImageSourceMemberProperty As DependencyProperty = DependencyProperty.Register(NameOf(ImageSourceMember), GetType(String), GetType(ControlArchivosRecientes))
    Public Shared ReadOnly ImageConverterProperty As DependencyProperty = DependencyProperty.Register(NameOf(ImageConverter), GetType(IValueConverter), GetType(ControlArchivosRecientes))
    Public Shared ReadOnly TitleProperty As DependencyProperty = DependencyProperty.Register(NameOf(Title), GetType(String), GetType(ControlArchivosRecientes))
    Public Shared ReadOnly ItemCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(ItemCommand), GetType(ICommand), GetType(ControlArchivosRecientes))
    ''' <summary>
    ''' Holds whatever RecentFile the hosting markup binds as selected; this class only stores it.
    ''' </summary>
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register(NameOf(SelectedItem), GetType(RecentFile), GetType(ControlArchivosRecientes))
    ''' <summary>
    ''' The change callback rebuilds both filtered views whenever a new collection is assigned,
    ''' including Nothing.
    ''' </summary>
    Public Shared ReadOnly ItemsSourceProperty As DependencyProperty = _
        DependencyProperty.Register(NameOf(ItemsSource), _
                                    GetType(IRecentFileCollection), _
                                    GetType(ControlArchivosRecientes), _
                                    New FrameworkPropertyMetadata(AddressOf ItemsSourceChanged))

    ''' <summary>
    ''' Only this class holds the key, so the view can be set solely through the private setter
    ''' below; the default Nothing means no view exists until ItemsSource is set.
    ''' </summary>
    Private Shared ReadOnly PinnedRecentDocumentsPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(PinnedRecentDocuments), GetType(ICollectionView), GetType(ControlArchivosRecientes), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly PinnedRecentDocumentsProperty As DependencyProperty = PinnedRecentDocumentsPropertyKey.DependencyProperty

    Private Shared ReadOnly UnpinnedRecentDocumentsPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(NameOf(UnpinnedRecentDocuments), GetType(ICollectionView), GetType(ControlArchivosRecientes), New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly UnpinnedRecentDocumentsProperty As DependencyProperty = UnpinnedRecentDocumentsPropertyKey.DependencyProperty

    ''' <summary>
    ''' The command hands its argument to RemoveRecentFile, which expects a RecentFile.
    ''' </summary>
    Private _RemoveRecentFileCommand As New Comando(AddressOf RemoveRecentFile)

    ''' <summary>
    ''' Keeps an item only when it is not remote; ExecuteFilter applies it just when
    ''' ShowRemoteRecentFiles is False.
    ''' </summary>
    Private ReadOnly OnlyLocalRecentFilesFilter As Predicate(Of Object) = Function(rf As RecentFile) Not rf.IsRemote

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property ImageSource() As ImageSource
        Get
            Return GetValue(ImageSourceProperty)
        End Get
        Set(ByVal value As ImageSource)
            SetValue(ImageSourceProperty, value)
        End Set
    End Property

    Public Property ImageSourceMember() As String
        Get
            Return GetValue(ImageSourceMemberProperty)
        End Get
        Set(ByVal value As String)
            SetValue(ImageSourceMemberProperty, value)
        End Set
    End Property

    Public Property ImageConverter() As IValueConverter
        Get
            Return GetValue(ImageConverterProperty)
        End Get
        Set(ByVal value As IValueConverter)
            SetValue(ImageConverterProperty, value)
        End Set
    End Property

    Public Property Title() As String
        Get
            Return GetValue(TitleProperty)
        End Get
        Set(ByVal value As String)
            SetValue(TitleProperty, value)
        End Set
    End Property

    Public Property ItemCommand() As ICommand
        Get
            Return GetValue(ItemCommandProperty)
        End Get
        Set(ByVal value As ICommand)
            SetValue(ItemCommandProperty, value)
        End Set
    End Property

    Public Property SelectedItem() As RecentFile
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(ByVal value As RecentFile)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    Public ReadOnly Property RemoveRecentFileCommand As Comando
        Get
            Return _RemoveRecentFileCommand
        End Get
    End Property

    ''' <summary>
    ''' Asks the entry to remove itself and then shows a confirmation message; nothing here
    ''' refreshes the views, so any change in the lists comes from the underlying collections.
    ''' </summary>
    Private Sub RemoveRecentFile(rf As RecentFile)
        rf.Remove()
        UserInteraction.Box(ValmeZo.Language.Literals.FileRemovedFromRecentList)
    End Sub

    Public Property ItemsSource() As IRecentFileCollection
        Get
            Return GetValue(ItemsSourceProperty)
        End Get
        Set(ByVal value As IRecentFileCollection)
            SetValue(ItemsSourceProperty, value)
        End Set
    End Property

    Public Property PinnedRecentDocuments() As ICollectionView
        Get
            Return GetValue(PinnedRecentDocumentsProperty)
        End Get
        Private Set(ByVal value As ICollectionView)
            SetValue(PinnedRecentDocumentsPropertyKey, value)
        End Set
    End Property

    Public Property UnpinnedRecentDocuments() As ICollectionView
        Get
            Return GetValue(UnpinnedRecentDocumentsProperty)
        End Get
        Private Set(ByVal value As ICollectionView)
            SetValue(UnpinnedRecentDocumentsPropertyKey, value)
        End Set
    End Property

    Private Shared Sub ItemsSourceChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        'Strange error arise if we do not cast obj to ControlArchivosRecientes. Must be a Xaml compilation error
        Dim ControlArchivos As ControlArchivosRecientes = DirectCast(obj, DorsaVel.Controls.ControlArchivosRecientes)
        ' Clearing both views on Nothing leaves the bindings with no list instead of a view over a
        ' collection that is no longer the source.
        If e.NewValue Is Nothing Then
            ControlArchivos.PinnedRecentDocuments = Nothing
            ControlArchivos.UnpinnedRecentDocuments = Nothing
            Return
        End If

        ' GetDefaultView returns the single view WPF shares for a given collection, so the filter
        ' set below also applies to any other binding to the same Pinned or Unpinned collection.
        ControlArchivos.PinnedRecentDocuments = CollectionViewSource.GetDefaultView(ControlArchivos.ItemsSource.Pinned)
        ControlArchivos.UnpinnedRecentDocuments = CollectionViewSource.GetDefaultView(ControlArchivos.ItemsSource.Unpinned)
        ' The filter is installed here because FilterChanged skips the views while they are still
        ' Nothing, so a Filter or ShowRemoteRecentFiles value set before ItemsSource only takes
        ' effect at this point.
        ControlArchivos.PinnedRecentDocuments.Filter = AddressOf ControlArchivos.ExecuteFilter
        ControlArchivos.UnpinnedRecentDocuments.Filter = AddressOf ControlArchivos.ExecuteFilter
    End Sub

    ''' <summary>
    ''' Filter and ShowRemoteRecentFiles share FilterChanged because either one changes what
    ''' ExecuteFilter returns.
    ''' </summary>
    Public Shared FilterProperty As DependencyProperty = _
         DependencyProperty.Register(NameOf(Filter), _
                                     GetType(Predicate(Of Object)), _
                                     GetType(ControlArchivosRecientes), _
                                     New FrameworkPropertyMetadata(AddressOf FilterChanged))

    Public Shared ShowRemoteRecentFilesProperty As DependencyProperty = _
         DependencyProperty.Register(NameOf(ShowRemoteRecentFiles), _
                                     GetType(Boolean), _
                                     GetType(ControlArchivosRecientes), _
                                     New FrameworkPropertyMetadata(AddressOf FilterChanged))

    Public Property Filter As Predicate(Of Object)
        Get
            Return GetValue(FilterProperty)
        End Get
        Set(value As Predicate(Of Object))
            SetValue(FilterProperty, value)
        End Set
    End Property

    Public Property ShowRemoteRecentFiles As Boolean
        Get
            Return GetValue(ShowRemoteRecentFilesProperty)
        End Get
        Set(value As Boolean)
            SetValue(ShowRemoteRecentFilesProperty, value)
        End Set
    End Property

    Private Shared Sub FilterChanged(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim ControlArchivos = DirectCast(obj, DorsaVel.Controls.ControlArchivosRecientes)
        ' Me.PinnedRecentDocuments Should be Nothing when Me.Filter is set by default
        If ControlArchivos.PinnedRecentDocuments IsNot Nothing Then
            ' Assigning Filter again, even with the same delegate, makes the view refresh and run
            ' ExecuteFilter over every item with the current settings.
            ControlArchivos.PinnedRecentDocuments.Filter = AddressOf ControlArchivos.ExecuteFilter
        End If
        If ControlArchivos.UnpinnedRecentDocuments IsNot Nothing Then
            ControlArchivos.UnpinnedRecentDocuments.Filter = AddressOf ControlArchivos.ExecuteFilter
        End If
    End Sub

    ''' <summary>
    ''' Example: with ShowRemoteRecentFiles False and Filter Nothing, a remote file gets NoFilter
    ''' True but fails the local check, so it is hidden, while a local file returns True. With
    ''' ShowRemoteRecentFiles True, only Filter decides.
    ''' </summary>
    Private Function ExecuteFilter(rf As RecentFile) As Boolean
        ' A missing Filter lets every item through; otherwise the caller's predicate decides.
        Dim NoFilter = Me.Filter Is Nothing OrElse Me.Filter.Invoke(rf)
        If Me.ShowRemoteRecentFiles Then Return NoFilter
        Return If(Me.OnlyLocalRecentFilesFilter.Invoke(rf), NoFilter, False)
    End Function

End Class
End Namespace
