' Ribbon group that lists registered servers as check items and keeps SelectedServer in step with
' the list. Assigning RegisteredServers recomputes the read-only count. Unless AllowUncheckInGroup
' is True, it also replaces a missing or stale selection with the first server. When each check
' item loads, its checked state is bound two-way to SelectedServer with the item's own server as
' parameter, so checking an item writes back to the group's selection.
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup
Imports ValmeZo
Imports Crono.Sql

Namespace Controls
Public Class RibbonGroupRegisteredServers
    Inherits DevExpress.Xpf.Ribbon.RibbonPageGroup


#Region "Dependency Properties"

    ''' <summary>
    ''' Defaults to True.
    ''' </summary>
    Public Shared ReadOnly AreItemsEnabledProperty As DependencyProperty =
        DependencyProperty.Register("AreItemsEnabled", GetType(Boolean), GetType(RibbonGroupRegisteredServers), New FrameworkPropertyMetadata(True))
    Public Property AreItemsEnabled As Boolean
        Get
            Return CType(GetValue(AreItemsEnabledProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(AreItemsEnabledProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Defaults to False, so by default a change to the server list fills in a selection.
    ''' </summary>
    Public Shared ReadOnly AllowUncheckInGroupProperty As DependencyProperty =
        DependencyProperty.Register("AllowUncheckInGroup", GetType(Boolean), GetType(RibbonGroupRegisteredServers), New FrameworkPropertyMetadata(AddressOf OnAllowUncheckInGroupPropertyChanged))
    Public Property AllowUncheckInGroup As Boolean
        Get
            Return CType(GetValue(AllowUncheckInGroupProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(AllowUncheckInGroupProperty, value)
        End Set
    End Property

    Private Shared Sub OnAllowUncheckInGroupPropertyChanged(rgrs As RibbonGroupRegisteredServers, e As DependencyPropertyChangedEventArgs)
        ' Only switching to False while nothing is selected triggers a default pick; switching to
        ' True leaves the current selection as it is.
        If Not CType(e.NewValue, Boolean) AndAlso rgrs.SelectedServer Is Nothing Then
            rgrs.RefreshDefaultSelected()
        End If
    End Sub

    Public Shared ReadOnly GroupIndexProperty As DependencyProperty =
        DependencyProperty.Register("GroupIndex", GetType(Integer), GetType(RibbonGroupRegisteredServers))
    Public Property GroupIndex As Integer
        Get
            Return CType(GetValue(GroupIndexProperty), Integer)
        End Get
        Set(ByVal value As Integer)
            SetValue(GroupIndexProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Writable only through this private key, which UpdateRegisteredServersCount uses.
    ''' </summary>
    Private Shared ReadOnly RegisteredServersCountPropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly("RegisteredServersCount", GetType(Integer), GetType(RibbonGroupRegisteredServers), New FrameworkPropertyMetadata(0))
    Public Shared ReadOnly RegisteredServersCountProperty As DependencyProperty = RegisteredServersCountPropertyKey.DependencyProperty
    Public ReadOnly Property RegisteredServersCount As Integer
        Get
            Return CType(GetValue(RegisteredServersCountProperty), Integer)
        End Get
    End Property

    Public Shared ReadOnly RegisteredServersProperty As DependencyProperty =
        DependencyProperty.Register("RegisteredServers", GetType(IEnumerable(Of RegisteredServer)), GetType(RibbonGroupRegisteredServers), New FrameworkPropertyMetadata(AddressOf OnRegisteredServersPropertyChanged))
    Public Property RegisteredServers As IEnumerable(Of RegisteredServer)
        Get
            Return CType(GetValue(RegisteredServersProperty), IEnumerable(Of RegisteredServer))
        End Get
        Set(ByVal value As IEnumerable(Of RegisteredServer))
            SetValue(RegisteredServersProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' No change callback, so setting SelectedServer directly, even to a server outside the list,
    ''' does not rerun RefreshDefaultSelected.
    ''' </summary>
    Public Shared ReadOnly SelectedServerProperty As DependencyProperty =
        DependencyProperty.Register("SelectedServer", GetType(RegisteredServer), GetType(RibbonGroupRegisteredServers))

    Private Shared Sub OnRegisteredServersPropertyChanged(rgrs As RibbonGroupRegisteredServers, e As DependencyPropertyChangedEventArgs)
        rgrs.RefreshDefaultSelected()
        rgrs.UpdateRegisteredServersCount()
    End Sub

    Public Property SelectedServer As RegisteredServer
        Get
            Return CType(GetValue(SelectedServerProperty), RegisteredServer)
        End Get
        Set(ByVal value As RegisteredServer)
            SetValue(SelectedServerProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Example: with servers A and B and selection C, C is not in the list, so A becomes selected;
    ''' with a null or empty list the selection becomes Nothing.
    ''' </summary>
    Private Sub RefreshDefaultSelected()
        If Not AllowUncheckInGroup Then
            If SelectedServer Is Nothing OrElse Not RegisteredServers.EmptyIfNull.Contains(SelectedServer) Then
                SelectedServer = RegisteredServers.EmptyIfNull.FirstOrDefault
            End If
        End If
    End Sub

    Private Sub UpdateRegisteredServersCount()
        ' EmptyIfNull makes a null list count as 0. A list changed in place raises no property
        ' change, so its count is refreshed only here.
        SetValue(RegisteredServersCountPropertyKey, RegisteredServers.EmptyIfNull.Count)

    End Sub

#End Region

    Private _ManageServersCommand As Comando =
        New Comando(Sub() ManageServers())
    Public ReadOnly Property ManageServersCommand As Comando
        Get
            Return _ManageServersCommand
        End Get
    End Property

    Private Sub ManageServers()
        ' Recounts after the panel call so that an edit to the same list instance, which raises no
        ' property change, is shown in the count.
        Paneles.PanelGlobalOptions.Show(Paneles.PanelGlobalOptionsViews.RegisteredServers)
        UpdateRegisteredServersCount()
    End Sub

    ''' <summary>
    ''' Runs on each check item's Loaded event. The item's DataContext is captured once as the
    ''' AreEqualConverter parameter, so a later DataContext change does not reach this binding.
    ''' </summary>
    Private Sub BarCheckItem_Loaded(sender As Object, e As RoutedEventArgs)
        Dim checkPanelItem As DevExpress.Xpf.Bars.BarCheckItem = DirectCast(sender, DevExpress.Xpf.Bars.BarCheckItem)
        Dim isCheckedBinding = New Binding("SelectedServer") With {
            .Source = Me,
            .Mode = BindingMode.TwoWay,
            .ConverterParameter = checkPanelItem.DataContext,
            .Converter = Converters.ConverterHandlerExtension.GetValueConverter(Of Converters.AreEqualConverter)()
        }
        checkPanelItem.SetBinding(DevExpress.Xpf.Bars.BarCheckItem.IsCheckedProperty, isCheckedBinding)

    End Sub

End Class

End Namespace
