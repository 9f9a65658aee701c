' Help submenu for the ribbon that adds two Boolean dependency properties, both True by default,
' for its markup and consumers to bind to.
Imports System.Windows
Imports System.Windows.Markup

Namespace Controls
Public Class RibbonButtonAyuda
    Inherits DevExpress.Xpf.Bars.BarSubItem

#Region "Dependency Properties"

    ''' <summary>
    ''' Registered with a default of True, so the value stays True unless explicitly set to False.
    ''' </summary>
    Public Shared ReadOnly OpcionesAvanzadasEnAcercaDeProperty As DependencyProperty =
        DependencyProperty.Register("OpcionesAvanzadasEnAcercaDe", GetType(Boolean), GetType(RibbonButtonAyuda), New FrameworkPropertyMetadata(True))
    Public Property OpcionesAvanzadasEnAcercaDe As Boolean
        Get
            Return CType(GetValue(OpcionesAvanzadasEnAcercaDeProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(OpcionesAvanzadasEnAcercaDeProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Also True by default and held per instance, like any dependency property.
    ''' </summary>
    Public Shared ReadOnly ShowJobManagerOptionProperty As DependencyProperty =
        DependencyProperty.Register("ShowJobManagerOption", GetType(Boolean), GetType(RibbonButtonAyuda), New FrameworkPropertyMetadata(True))
    Public Property ShowJobManagerOption As Boolean
        Get
            Return CType(GetValue(ShowJobManagerOptionProperty), Boolean)
        End Get
        Set(ByVal value As Boolean)
            SetValue(ShowJobManagerOptionProperty, value)
        End Set
    End Property

#End Region

End Class

End Namespace
