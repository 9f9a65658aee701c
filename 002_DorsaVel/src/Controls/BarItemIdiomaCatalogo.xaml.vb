' Bar button item that keeps a language in step with a catalog in both directions: setting the
' catalog reads its language, and setting the language writes it to the catalog. The command opens
' a selection panel to change the language. While the item is loaded, it also follows language
' changes reported through the CatalogSelectedLanguageChanged event.
Imports System.Windows
Imports ValmeZo
Imports Crono.Sql

Namespace Controls
Public Class BarItemIdiomaCatalogo : Inherits DevExpress.Xpf.Bars.BarButtonItem

#Region "declaraciones"

    Public Shared ReadOnly CatalogoProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(Catalogo), GetType(ICommonCatalog), GetType(BarItemIdiomaCatalogo),
                                        New FrameworkPropertyMetadata(AddressOf CatalogoCambiado))

    Public Property Catalogo As ICommonCatalog
        Get
            Return CType(GetValue(CatalogoProperty), ICommonCatalog)
        End Get
        Set(value As ICommonCatalog)
            SetValue(CatalogoProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Reads the language from the new catalog. The value is Languages.SystemLanguage when there is no catalog
    ''' or it returns no language.
    ''' </summary>
    Private Shared Sub CatalogoCambiado(biic As BarItemIdiomaCatalogo, e As DependencyPropertyChangedEventArgs)
        biic.UpdateSelectedCatalogLanguage()
    End Sub

    Public Shared ReadOnly SelectedCatalogLanguageProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(SelectedCatalogLanguage), GetType(Languages), GetType(BarItemIdiomaCatalogo),
                                        New FrameworkPropertyMetadata(AddressOf SelectedCatalogLanguageChanged))

    Public Property SelectedCatalogLanguage As Languages
        Get
            Return CType(GetValue(SelectedCatalogLanguageProperty), Languages)
        End Get
        Set(value As Languages)
            SetValue(SelectedCatalogLanguageProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' With no catalog, the chosen language stays only on this item. WPF calls this callback only
    ''' when the value really changes, so assigning the same language again does not call
    ''' SetSelectedLanguage.
    ''' </summary>
    Private Shared Sub SelectedCatalogLanguageChanged(biic As BarItemIdiomaCatalogo, e As DependencyPropertyChangedEventArgs)
        If biic.Catalogo IsNot Nothing Then biic.Catalogo.SetSelectedLanguage(CType(e.NewValue, Languages))
    End Sub

#End Region

    Private Sub UpdateSelectedCatalogLanguage()
        SelectedCatalogLanguage = (Catalogo?.GetSelectedLanguage).IfIsNull(Languages.SystemLanguage)
    End Sub

    Public ReadOnly Property ChangeCatalogLanguageCommand As Comando = New Comando(AddressOf ChangeCatalogLanguage)

    Public Sub ChangeCatalogLanguage()
        Dim panel As New Paneles.PanelSeleccionIdiomaCatalogo(Catalogo, SelectedCatalogLanguage)
        ' The language changes only when the window is confirmed, and the assignment then reaches
        ' the catalog through SelectedCatalogLanguageChanged.
        If Paneles.VentanaBase.MostrarVentana(panel) Then SelectedCatalogLanguage = panel.SelectedLanguage
    End Sub

    Public Sub New()
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

    End Sub

    Private Sub OnCatalogSelectedLanguageChanged(cat As ICommonCatalog, newLanguage As Languages)
        ' Reference equality ignores reports that come from any other catalog instance.
        If Catalogo IsNot Nothing AndAlso cat Is Catalogo Then SelectedCatalogLanguage = newLanguage
    End Sub

    Protected Overrides Sub OnLoaded(sender As Object, e As RoutedEventArgs)
        MyBase.OnLoaded(sender, e)
        ' The handler is attached on load and detached on unload, so an item that is not loaded
        ' does not follow the catalog's changes.
        AddHandler CatalogSelectedLanguageChanged, AddressOf OnCatalogSelectedLanguageChanged
    End Sub

    Protected Overrides Sub OnUnloaded(sender As Object, e As RoutedEventArgs)
        MyBase.OnUnloaded(sender, e)
        RemoveHandler CatalogSelectedLanguageChanged, AddressOf OnCatalogSelectedLanguageChanged
    End Sub

End Class
End Namespace
