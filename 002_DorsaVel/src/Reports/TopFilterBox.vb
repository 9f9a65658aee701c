' WPF control that displays a top filter as a box in a data panel, showing the filter's name and
' whether it is enabled. Assigning TopFilter refreshes the read-only Text and IsTopFilterEnabled
' properties that the template binds to. PropertiesCommand opens the top selection panel and, when
' it is accepted, refreshes those values and reruns the panel's query. The template is loaded once
' from a packed XAML resource dictionary.
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel.Controles
Imports DorsaVel.Paneles

Namespace Reports
''' <summary>
''' Represents a predicate with a top filter.
''' </summary>
Partial Public Class TopFilterBox
    Inherits PredicateBoxBase

    Shared Sub New()

        Dim style As New ResourceDictionary() With {
          .Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Controls/TopFilterBoxTemplate.xaml", UriKind.Absolute)
        }
        ' The resource keyed by this type becomes the default Template for every TopFilterBox
        ' instance.
        Control.TemplateProperty.OverrideMetadata(GetType(TopFilterBox), New FrameworkPropertyMetadata(style(GetType(TopFilterBox))))

    End Sub

    Public Sub New()

        MyBase.New

        PropertiesCommand = New Comando(AddressOf ShowProperties)

    End Sub

    ''' <summary>
    ''' These are read-only dependency properties: only this class can write them, through the
    ''' private key, while bindings read them through the public property.
    ''' </summary>
    Private Shared TextPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("Text", GetType(String), GetType(TopFilterBox), New FrameworkPropertyMetadata())
    Public Shared TextProperty As DependencyProperty = TextPropertyKey.DependencyProperty
    ''' <summary>
    ''' Gets the title to display for this box.
    ''' </summary>
    Public Property Text As String
        Get
            Return CStr(GetValue(TextProperty))
        End Get
        Private Set(value As String)
            SetValue(TextPropertyKey, value)
        End Set
    End Property

    Private Shared IsTopFilterEnabledPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly("IsTopFilterEnabled", GetType(Boolean), GetType(TopFilterBox), New FrameworkPropertyMetadata())
    Public Shared IsTopFilterEnabledProperty As DependencyProperty = IsTopFilterEnabledPropertyKey.DependencyProperty

    ''' <summary>
    ''' Gets a value indicating if the top filter is being applied.
    ''' </summary>
    Public Property IsTopFilterEnabled As Boolean
        Get
            Return CBool(GetValue(IsTopFilterEnabledProperty))
        End Get
        Private Set(value As Boolean)
            SetValue(IsTopFilterEnabledPropertyKey, value)
        End Set
    End Property

    Private Shared ReadOnly TopFilterProperty As DependencyProperty = DependencyProperty.Register(
    "TopFilter", GetType(TopFilter), GetType(TopFilterBox),
      New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf OnTopFilterChanged)))

    Public Property TopFilter As TopFilter
        Get
            Return DirectCast(GetValue(TopFilterProperty), TopFilter)
        End Get
        Set(value As TopFilter)
            SetValue(TopFilterProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Runs every time TopFilter changes, including its first assignment, so the displayed name and
    ''' the enabled flag follow the new filter.
    ''' </summary>
    Private Shared Sub OnTopFilterChanged(control As TopFilterBox, e As DependencyPropertyChangedEventArgs)

        control.RefreshTopProperties()

    End Sub

    Public Property PropertiesCommand As Comando

    Private Sub ShowProperties()

        ' Editing is blocked in read-only mode and when the box is not hosted in a DataPanel,
        ' because the query passed to the dialog and rerun afterwards comes from that panel.
        If IsReadOnly Then Return
        Dim targetPanel As DataPanel = Me.Panel.[TryCast](Of DataPanel)()
        If targetPanel Is Nothing Then Return
        If PanelSelectTop.Show(TopFilter, targetPanel.Consulta).IsAccepted Then
            RefreshTopProperties()
            targetPanel.ReejecutarConsulta()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes <see cref="Text" />.
    ''' </summary>
    Private Sub RefreshTopProperties()
        ' An empty or missing filter name falls back to the label "TOP".
        Text = TopFilter.Name.NullIfEmpty.IfIsNull("TOP")
        IsTopFilterEnabled = TopFilter.IsEnabled
    End Sub

End Class
End Namespace
