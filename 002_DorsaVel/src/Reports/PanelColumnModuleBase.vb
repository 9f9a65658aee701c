' Base for the pages of the column property panel: each page names its view, may offer a ribbon
' button, and takes part in a validate-then-save pass ordered by SaveOrder.
Imports System.Windows

Namespace Reports
Public MustInherit Class PanelColumnModuleBase
    Inherits DevExpress.Xpf.WindowsUI.PageViewItem

    Public Shared ReadOnly RibbonButtonProperty As DependencyProperty = DependencyProperty.Register(NameOf(RibbonButton), GetType(DevExpress.Xpf.Bars.BarItem), GetType(PanelColumnModuleBase))

    Public Property RibbonButton As DevExpress.Xpf.Bars.BarItem
        Get
            Return GetValue(RibbonButtonProperty)
        End Get
        Set(value As DevExpress.Xpf.Bars.BarItem)
            SetValue(RibbonButtonProperty, value)
        End Set
    End Property

    Public Overridable ReadOnly Property SaveOrder As Integer = 0
    Public MustOverride ReadOnly Property LinkedView As VistasPropiedadesColumna

    ''' <summary>
    ''' PanelColumnProperties calls this on every page before any SaveChanges, and one False cancels
    ''' the whole save.
    ''' </summary>
    Public MustOverride Function CanSaveChanges() As Boolean
    Public MustOverride Sub SaveChanges()
End Class
End Namespace
