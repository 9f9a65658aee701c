Imports ValmeZo
Imports ValmeZo.Language.Literals

Namespace Paneles
''' <summary>
''' Lógica de interacción para PanelSeleccionIdiomaCatalogo.xaml
''' </summary>
Public Class PanelSeleccionIdiomaCatalogo
    Inherits PanelBase

    Public Property SelectedLanguage As Common.Languages
    Private ReadOnly _Catalog As Common.ICommonCatalog
    ''' <summary>
    ''' Read from the catalog on every access, so it reflects the catalog's current languages.
    ''' </summary>
    ReadOnly Property CatalogLanguages As IEnumerable(Of Common.Languages)
        Get
            Return _Catalog.TodosLosIdiomasDelCatalogo
        End Get
    End Property
    Sub New(c As Common.ICommonCatalog, selected As Common.Languages)
        MyBase.New(SelectTheCatalogLanguage)
        InitializeComponent()
        SelectedLanguage = selected
        ' CatalogLanguages reads _Catalog, so it must be assigned before DataContext is set. A
        ' Nothing catalog makes that property throw.
        _Catalog = c
        DataContext = New Clon(Me)
        StartSize = New System.Windows.Size(400, 250)
        IsHeightSizable = False
        IsWidthSizable = False
        AcceptIconVisible = False
    End Sub
End Class
End Namespace
