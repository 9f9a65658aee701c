' Hosts one property page per registered column view and drives a two-phase save across them.
' Factories keyed by view live in a shared registry filled by the static constructor. Each panel
' calls every factory for its column and query, adds the pages and their ribbon buttons, and keeps
' VistaSeleccionada in step with the selected page. GuardarCambios first asks every page to
' validate, in SaveOrder, and only then saves them all.
Imports System.Collections.Generic
Imports System.Windows
Imports ValmeZo

Namespace Reports
''' <summary>
''' Lógica de interacción para PanelColumnProperties.xaml
''' </summary>
Partial Public Class PanelColumnProperties
    Inherits Paneles.PanelBase

    ''' <summary>
    ''' Shared by all panels; calling RegisterModule with a view already present replaces its
    ''' factory.
    ''' </summary>
    Private Shared ReadOnly RegisteredModules As New Dictionary(Of VistasPropiedadesColumna, Func(Of QueryColumn, Query, PanelColumnModuleBase))

    Shared Sub New()
        RegisterModule(VistasPropiedadesColumna.General, Function(col As QueryColumn, query As Query) New PanelColumnGeneralModule(col, query))
        RegisterModule(VistasPropiedadesColumna.Format, Function(col As QueryColumn, query As Query) New PanelColumnFormatModule(col))
        RegisterModule(VistasPropiedadesColumna.ColumnFormat, Function(col As QueryColumn, query As Query) New PanelColumnStyleDefaultModule(col))
    End Sub

    Public Shared Sub RegisterModule(view As VistasPropiedadesColumna, fabric As Func(Of QueryColumn, Query, PanelColumnModuleBase))
        RegisteredModules(view) = fabric
    End Sub

    Private ReadOnly _StartView As VistasPropiedadesColumna
    Public Property VistaSeleccionada As VistasPropiedadesColumna
    Friend ReadOnly Modules As IEnumerable(Of PanelColumnModuleBase)

    ''' <summary>
    ''' One page per registered module, in registration order, each over the column c of the query
    ''' con; the page shown and VistaSeleccionada follow each other.
    ''' </summary>
    Public Sub New(c As QueryColumn, con As Query)
        InitializeComponent()
        ' ToList builds the pages once; without it, every pass over Modules would call the
        ' factories again and yield new, unattached pages.
        Modules = RegisteredModules.Values.Select(Function(fabric) fabric(c, con)).ToList
        For Each m In Modules
            ' Each page binds to its own properties.
            m.DataContext = m
            PageView.Items.Add(m)
            If m.RibbonButton IsNot Nothing Then RibbonGroup.Items.Add(m.RibbonButton)
        Next
        AddHandler PageView.SelectionChanged, Sub(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs)
                                                  Dim page = TryCast(PageView.SelectedItem, PanelColumnModuleBase)
                                                  ' SelectionChanged also bubbles up from selectors
                                                  ' inside the pages, and only PageView's own changes
                                                  ' update the view.
                                                  If e.OriginalSource Is PageView AndAlso page IsNot Nothing Then VistaSeleccionada = page.LinkedView
                                              End Sub
        AddHandler Loaded, Sub(sender As Object, e As RoutedEventArgs)
                               PanelBase_Loaded(sender, e)
                               ' PanelBase_Loaded runs first, so the start view is in place before
                               ' the matching page is selected; with no match, SelectedItem is set
                               ' to Nothing.
                               PageView.SelectedItem = Modules.FirstOrDefault(Function(m) m.LinkedView = VistaSeleccionada)
                           End Sub
    End Sub

    Public Sub New(c As QueryColumn, con As Query, v As VistasPropiedadesColumna)
        Me.New(c, con)
        ' Set after the chained constructor; the two-argument form leaves it at the enum's default
        ' value.
        _StartView = v
    End Sub

    Private Sub PanelBase_Loaded(sender As Object, e As RoutedEventArgs)
        If _StartView <> VistaSeleccionada Then
            VistaSeleccionada = _StartView
            Me.NotifySomePropertiesMightHaveChanged()
        End If
    End Sub

    Public Overrides Function GuardarCambios() As Boolean
        ' Every page is validated before any is saved, so one refusal leaves the column unchanged.
        For Each m As PanelColumnModuleBase In Modules.OrderBy(Function(x) x.SaveOrder)
            If m.CanSaveChanges() = False Then Return False
        Next
        For Each m As PanelColumnModuleBase In Modules.OrderBy(Function(x) x.SaveOrder)
            m.SaveChanges()
        Next
        Return True
    End Function
End Class
End Namespace
