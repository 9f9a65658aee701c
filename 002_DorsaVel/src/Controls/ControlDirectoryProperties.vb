' Edits one level of a layered configuration as a WPF control. Each setting has an own value on
' the control and an Actual value that falls back to the ParentProperties context when the own
' value is Nothing. Setting OwnProperties builds a TwoWayViewModelClon over that context and this
' control, exposed read-only as ViewModel. Changing ParentProperties asks a view model found in
' DataContext to re-announce its properties. The edit commands open panels that change only the
' own values, and the shared constructor attaches the XAML template.
Imports System.Windows
Imports System.Windows.Controls
Imports Alternet.Common
Imports ValmeZo.Config
Imports ValmeZo.Language.Literals
Imports Sydadex.Sql
Imports DralaZa
Imports ValmeZo


Namespace Controls
    ''' <summary>
    ''' Conjunto de propiedades replicables
    ''' </summary>
    Public Class ControlDirectoryProperties
        Inherits Control


        Public Shared ReadOnly IsGlobalConfigurationProperty As DependencyProperty = DependencyProperty.Register("IsGlobalConfiguration", GetType(Boolean), GetType(ControlDirectoryProperties))
        Public Property IsGlobalConfiguration As Boolean
            Get
                Return GetValue(IsGlobalConfigurationProperty)
            End Get
            Set
                SetValue(IsGlobalConfigurationProperty, Value)
            End Set
        End Property
        ''' <summary>
        ''' The change callback is the only place ViewModel is assigned, so the view model follows
        ''' the current OwnProperties value.
        ''' </summary>
        Public Shared ReadOnly OwnPropertiesProperty As DependencyProperty = DependencyProperty.Register("OwnProperties", GetType(IEngineContext), GetType(ControlDirectoryProperties), New FrameworkPropertyMetadata(AddressOf OnOwnPropertiesPropertyChanged))

        Public Property OwnProperties As IEngineContext
            Get
                Return GetValue(OwnPropertiesProperty)
            End Get
            Set
                SetValue(OwnPropertiesProperty, Value)
            End Set
        End Property
        ''' <summary>
        ''' Replaces rather than updates the view model: a new non-null context yields a fresh
        ''' TwoWayViewModelClon paired with this control, and Nothing drops it. After that
        ''' EditNetworkCredentials cannot run, because it calls ViewModel.LoadModel.
        ''' </summary>
        Private Shared Sub OnOwnPropertiesPropertyChanged(cdp As ControlDirectoryProperties, e As DependencyPropertyChangedEventArgs)
            If e.NewValue Is Nothing Then
                cdp.ViewModel = Nothing
            Else
                cdp.ViewModel = New TwoWayViewModelClon(Of IEngineContext)(e.NewValue, cdp)
            End If
        End Sub

        Public Shared ReadOnly ParentPropertiesProperty As DependencyProperty = DependencyProperty.Register("ParentProperties", GetType(IEngineContext), GetType(ControlDirectoryProperties), New FrameworkPropertyMetadata(AddressOf OnParentPropertiesPropertyChanged))

        Public Property ParentProperties As IEngineContext
            Get
                Return GetValue(ParentPropertiesProperty)
            End Get
            Set
                SetValue(ParentPropertiesProperty, Value)
            End Set
        End Property
        ''' <summary>
        ''' Only a TwoWayViewModelClon held in DataContext is notified. If DataContext holds
        ''' anything else, including Nothing, the parent change is not announced, and the Actual
        ''' getters simply pick up the new parent the next time they are read.
        ''' </summary>
        Private Shared Sub OnParentPropertiesPropertyChanged(cdp As ControlDirectoryProperties, e As DependencyPropertyChangedEventArgs)
            If TypeOf cdp.DataContext Is TwoWayViewModelClon(Of IEngineContext) Then
                DirectCast(cdp.DataContext, TwoWayViewModelClon(Of IEngineContext)).NotifySomePropertiesMightHaveChanged()
            End If
        End Sub

        ''' <summary>
        ''' The key stays private so ViewModel can only be set from inside this class, while
        ''' ViewModelProperty is public for bindings and lookups.
        ''' </summary>
        Private Shared ReadOnly ViewModelPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("ViewModel", GetType(TwoWayViewModelClon(Of IEngineContext)), GetType(ControlDirectoryProperties), New FrameworkPropertyMetadata(Nothing))
        Public Shared ReadOnly ViewModelProperty As DependencyProperty = ViewModelPropertyKey.DependencyProperty
        Public Property ViewModel As TwoWayViewModelClon(Of IEngineContext)
            Get
                Return GetValue(ViewModelProperty)
            End Get
            Private Set
                SetValue(ViewModelPropertyKey, Value)
            End Set
        End Property


        ''' <summary>
        ''' Properties marked ModelProperty are plain auto-properties holding this level's own
        ''' values, not dependency properties, so assigning them raises no change notification from
        ''' this class.
        ''' </summary>
        <ModelProperty>
        Public Property CatalogFile As IFileLocation
        ''' <summary>
        ''' The own value wins and the parent fills in. With CatalogFile Nothing and a parent
        ''' catalog set, the parent's file is returned. The ?. operator turns a missing parent into
        ''' Nothing, leaving only the own value. The setter writes the own value, never the
        ''' parent's.
        ''' </summary>
        Public Property ActualCatalogFile As IFileLocation
            Get
                Return {CatalogFile, ParentProperties?.CatalogFile}.FirstNotNull
            End Get
            Set
                CatalogFile = Value
            End Set
        End Property
        <ModelProperty>
        Public Property GitHubToken As GitHubToken
        Public Property ActualGitHubToken As GitHubToken
            Get
                ' Same fallback as ActualCatalogFile; the DirectCast narrows FirstNotNull's result
                ' to GitHubToken.
                Return DirectCast({GitHubToken, ParentProperties?.GitHubToken}.FirstNotNull, GitHubToken)
            End Get
            Set
                GitHubToken = Value
            End Set
        End Property
        <ModelProperty>
        Public Property AmazonKey As IAmazonKey
        Public Property ActualAmazonKey As IAmazonKey
            Get
                Return {AmazonKey, ParentProperties?.AmazonKey}.FirstNotNull
            End Get
            Set
                AmazonKey = Value
            End Set
        End Property
        <ModelProperty>
        Public Property CalendasToken As ICalendasToken
        Public Property ActualCalendasToken As ICalendasToken
            Get
                Return {CalendasToken, ParentProperties?.CalendasToken}.FirstNotNull
            End Get
            Set
                CalendasToken = Value
            End Set
        End Property
        <ModelProperty>
        Public Property BakDirectory As IO.DirectoryInfo
        Public Property ActualBakDirectory As IO.DirectoryInfo
            Get
                Return {BakDirectory, ParentProperties?.BakDirectory}.FirstNotNull
            End Get
            Set
                BakDirectory = Value
            End Set
        End Property
        <ModelProperty>
        Public Property Connection As IDataSource
        Public Property ActualConnection As IDataSource
            Get
                ' The parent is read through ISharedContext. DirectCast passes Nothing through
                ' unchanged, but a non-null parent that does not implement that interface raises
                ' InvalidCastException.
                Return {Connection, DirectCast(ParentProperties, ISharedContext)?.Connection}.FirstNotNull
            End Get
            Set
                Connection = Value
            End Set
        End Property
        <ModelProperty>
        Public Property MailAccount As MailConfiguration
        Public Property ActualMailAccount As MailConfiguration
            Get
                Return {MailAccount, ParentProperties?.MailAccount}.FirstNotNull
            End Get
            Set
                MailAccount = Value
            End Set
        End Property
        <ModelProperty>
        Public Property DownloadsDirectory As IO.DirectoryInfo
        Public Property ActualDownloadsDirectory As IO.DirectoryInfo
            Get
                Return {DownloadsDirectory, ParentProperties?.DownloadsDirectory}.FirstNotNull
            End Get
            Set
                DownloadsDirectory = Value
            End Set
        End Property
        ''' <summary>
        ''' Replacements, Proxy, NetworkCredentials and DefaultTextEditor have no Actual counterpart
        ''' in this class, so no fallback to ParentProperties is computed for them here.
        ''' </summary>
        <ModelProperty>
        Public Property Replacements As List(Of Replacement)
        <ModelProperty>
        Public Property Proxy As INetworkProxy
        <ModelProperty>
        Public Property NetworkCredentials As IEnumerable(Of HostNetworkCredentials)

        <ModelProperty>
        Public Property DefaultTextEditor As System.IO.FileInfo

        ''' <summary>
        ''' Both read-only values come from shared application state, so every instance shows the
        ''' same directory and flag regardless of OwnProperties or ParentProperties.
        ''' </summary>
        Public ReadOnly Property ConfigurationDirectory As System.IO.DirectoryInfo
            Get
                Return ValmeZo.SydadexDirectories.ConfigurationDirectory
            End Get
        End Property
        Public ReadOnly Property UseMachineConfiguration As Boolean
            Get
                Return Machine.UseMachineConfiguration
            End Get
        End Property

#Region "Edicion de propiedades"
        ''' <summary>
        ''' Each command field is created with the instance and wraps a private edit method, so the
        ''' property returns the same Comando object on every read.
        ''' </summary>
        Private _EditMailAccountCommand As New Comando(Sub() EditMailAccount())
        Public ReadOnly Property EditMailAccountCommand As Comando
            Get
                Return _EditMailAccountCommand
            End Get
        End Property
        ''' <summary>
        ''' Starts from the own account, or from a new MailConfiguration when there is none, never
        ''' from the inherited one. The panel works on the SydadexClone result, and MailAccount is
        ''' reassigned only when Show returns True.
        ''' </summary>
        Private Sub EditMailAccount()
            Dim account As MailConfiguration = {Me.MailAccount, New MailConfiguration}.FirstNotNull.SydadexClone
            If DorsaVel.Paneles.PanelSmtpAccount.Show(account) Then Me.MailAccount = account
        End Sub
        Private _EditGitHubTokenCommand As New Comando(Sub() EditGitHubToken())
        Public ReadOnly Property EditGitHubTokenCommand As Comando
            Get
                Return _EditGitHubTokenCommand
            End Get
        End Property
        ''' <summary>
        ''' As with the mail account, a False result from the panel leaves GitHubToken unchanged.
        ''' </summary>
        Private Sub EditGitHubToken()
            Dim token As GitHubToken = {Me.GitHubToken, New GitHubToken}.FirstNotNull.SydadexClone
            If DorsaVel.Paneles.PanelGitHubToken.Show(token) Then Me.GitHubToken = token
        End Sub
        Private _EditAmazonKeyCommand As New Comando(Sub() EditAmazonKey())
        Public ReadOnly Property EditAmazonKeyCommand As Comando
            Get
                Return _EditAmazonKeyCommand
            End Get
        End Property
        ''' <summary>
        ''' A new DralaZa.AmazonKey seeds the editor when no own key exists.
        ''' </summary>
        Private Sub EditAmazonKey()
            Dim key As IAmazonKey = {Me.AmazonKey, New DralaZa.AmazonKey}.FirstNotNull.SydadexClone
            If DorsaVel.Paneles.PanelAmazonKey.Show(key) Then Me.AmazonKey = key
        End Sub
        Private _EditCalendasTokenCommand As New Comando(Sub() EditCalendasToken())
        Public ReadOnly Property EditCalendasTokenCommand As Comando
            Get
                Return _EditCalendasTokenCommand
            End Get
        End Property
        Private Sub EditCalendasToken()
            Dim token As ICalendasToken = {Me.CalendasToken, New ValmeZo.CalendasToken}.FirstNotNull.SydadexClone
            If DorsaVel.Paneles.PanelCalendasToken.Show(token) Then Me.CalendasToken = token
        End Sub
        Private _EditCatalogFileCommand As New Comando(Sub() EditCatalogFile())
        Public ReadOnly Property EditCatalogFileCommand As Comando
            Get
                Return _EditCatalogFileCommand
            End Get
        End Property
        ''' <summary>
        ''' Unlike the other editors, the picker's result is stored whatever it is. A Nothing result
        ''' clears the own CatalogFile, so ActualCatalogFile falls back to the parent's catalog.
        ''' </summary>
        Private Sub EditCatalogFile()
            Dim file As IReadableFileLocation = Reports.PanelSeleccionCatalogo.Show(Me.CatalogFile)
            If file Is Nothing Then
                CatalogFile = Nothing
            Else
                Me.CatalogFile = file
            End If
        End Sub
        Private _EditNetworkCredentialsCommand As New Comando(Sub() EditNetworkCredentials())
        Public ReadOnly Property EditNetworkCredentialsCommand As Comando
            Get
                Return _EditNetworkCredentialsCommand
            End Get
        End Property
        ''' <summary>
        ''' LoadModel runs on the view model before NetworkCredentials is read and passed to the
        ''' panel. The panel's return value replaces the collection with no confirmation check.
        ''' </summary>
        Private Sub EditNetworkCredentials()
            ViewModel.LoadModel()
            NetworkCredentials = DorsaVel.Paneles.PanelManageNetworkCredentials.Show(Me.NetworkCredentials)
        End Sub
        Private _EditProxyCommand As New Comando(Sub() EditProxy())
        Public ReadOnly Property EditProxyCommand As Comando
            Get
                Return _EditProxyCommand
            End Get
        End Property
        ''' <summary>
        ''' Seeded with a new ValmeZo.NetworkProxy when no own proxy is set.
        ''' </summary>
        Private Sub EditProxy()
            Dim networkProxy As INetworkProxy = {Me.Proxy, New ValmeZo.NetworkProxy}.FirstNotNull.SydadexClone
            If DorsaVel.Paneles.PanelProxy.Show(networkProxy) Then Me.Proxy = networkProxy
        End Sub
        Private _EditReplacementsCommand As New Comando(Sub() EditReplacements())
        Public ReadOnly Property EditReplacementsCommand As Comando
            Get
                Return _EditReplacementsCommand
            End Get
        End Property
        ''' <summary>
        ''' A missing list is handed to the panel as an empty List, and the returned list passes
        ''' through NullIfEmpty before it replaces Replacements.
        ''' </summary>
        Private Sub EditReplacements()
            Me.Replacements = DorsaVel.Paneles.PanelReplacements.Show(Me.Replacements.IfIsNull(New List(Of Replacement))).NullIfEmpty
        End Sub
#End Region


        ''' <summary>
        ''' Runs once before the type is first used. It loads the template dictionary by pack URI
        ''' and makes the entry keyed by the ControlDirectoryProperties Type the default Template
        ''' for every instance. If that key is absent, the indexer yields Nothing and no template is
        ''' set.
        ''' </summary>
        Shared Sub New()
            Dim generic As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ControlDirectoryPropertiesTemplate.xaml", UriKind.Absolute)}
            TemplateProperty.OverrideMetadata(GetType(ControlDirectoryProperties), New FrameworkPropertyMetadata(generic(GetType(ControlDirectoryProperties))))
        End Sub
    End Class
End Namespace
