' Base WPF control shared by the predicate boxes. It supplies three frozen background brushes, the
' IsReadOnly and Panel dependency properties, and a PopupMenu property that also installs the menu
' as the control's DevExpress context menu, so subclasses only need to assign it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ValmeZo

Namespace Reports
    Public Class PredicateBoxBase
        Inherits Control
        ''' <summary>
        ''' Light yellow for a normal predicate, a stronger yellow for a global one, and grey for a
        ''' disabled one.
        ''' </summary>
        Public Shared ReadOnly BackgroundPredicate As New SolidColorBrush(Color.FromRgb(255, 255, 200))
        Public Shared ReadOnly BackgroundPredicateGlobal As New SolidColorBrush(Color.FromRgb(255, 255, 130))
        Public Shared ReadOnly BackgroundPredicateDisabled As New SolidColorBrush(Color.FromRgb(200, 200, 200))

        ''' <summary>
        ''' Freezing makes the shared brushes immutable, so every instance and any thread can use
        ''' the same objects without copying.
        ''' </summary>
        Shared Sub New()
            BackgroundPredicate.Freeze()
            BackgroundPredicateGlobal.Freeze()
            BackgroundPredicateDisabled.Freeze()
        End Sub
        Private Shared ReadOnly IsReadOnlyProperty As DependencyProperty = DependencyProperty.Register("IsReadOnly", GetType(Boolean), GetType(PredicateBoxBase))
        Public Property IsReadOnly As Boolean
            Get
                Return GetValue(IsReadOnlyProperty)
            End Get
            Set(value As Boolean)
                SetValue(IsReadOnlyProperty, value)
            End Set
        End Property
        Private Shared ReadOnly PanelProperty As DependencyProperty = DependencyProperty.Register("Panel", GetType(IPanel), GetType(PredicateBoxBase))
        Public Property Panel As IPanel
            Get
                Return GetValue(PanelProperty)
            End Get
            Set(value As IPanel)
                SetValue(PanelProperty, value)
            End Set
        End Property
        Private _PopupMenu As DevExpress.Xpf.Bars.PopupMenu
        Protected Property PopupMenu As DevExpress.Xpf.Bars.PopupMenu
            Get
                Return Me._PopupMenu
            End Get
            Set(value As DevExpress.Xpf.Bars.PopupMenu)
                ' The backing field and the attached DevExpress context menu are kept in step, and
                ' assigning Nothing removes the context menu.
                Me._PopupMenu = value
                DevExpress.Xpf.Bars.BarManager.SetDXContextMenu(Me, value)
            End Set
        End Property

    End Class
End Namespace
