' Ribbon control that shows one PredicateBase. It loads its template from a resource dictionary
' and works as a drag source for the predicate. A right-click builds a popup menu from the
' predicate, hovering shows the predicate's tooltip text, and a command opens the filter
' properties for the predicate within the current sheet's report.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo

Namespace Reports
    Public Class RibbonPredicateBox
        Inherits PredicateBoxBase
        ''' <summary>
        ''' The resource keyed by this type in the dictionary becomes the default Template.
        ''' </summary>
        Shared Sub New()
            Dim res As ResourceDictionary = New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/EditorConsulta/Controls/RibbonPredicateBoxTemplate.xaml", UriKind.Absolute)}
            TemplateProperty.OverrideMetadata(GetType(RibbonPredicateBox), New FrameworkPropertyMetadata(res.Item(GetType(RibbonPredicateBox))))
        End Sub
        ''' <summary>
        ''' WPF raises ToolTipOpening only when ToolTip is not null; OnToolTipOpening replaces this
        ''' text with the predicate's own.
        ''' </summary>
        Sub New()
            ToolTip = "x"
        End Sub
        ''' <summary>
        ''' Panel takes precedence over CurrentSheet; with neither set, only the local flag counts.
        ''' </summary>
        Public ReadOnly Property ActualIsReadOnly As Boolean
            Get
                If Panel IsNot Nothing Then
                    Return IsReadOnly OrElse Panel.Dashboard.IsReadOnly
                ElseIf CurrentSheet IsNot Nothing Then
                    Return IsReadOnly OrElse CurrentSheet.Dashboard.IsReadOnly
                Else
                    Return IsReadOnly
                End If
            End Get
        End Property
        Private Shared ReadOnly PredicateBaseProperty As DependencyProperty = DependencyProperty.Register("PredicateBase", GetType(PredicateBase), GetType(RibbonPredicateBox), New FrameworkPropertyMetadata(AddressOf OnPredicateBaseChanged))
        Private Shared Sub OnPredicateBaseChanged(rpb As RibbonPredicateBox, e As DependencyPropertyChangedEventArgs)
        End Sub
        Public Property PredicateBase As PredicateBase
            Get
                Return CType(GetValue(PredicateBaseProperty), PredicateBase)
            End Get
            Set(value As PredicateBase)
                SetValue(PredicateBaseProperty, value)
            End Set
        End Property
        Private Shared ReadOnly CurrentSheetProperty As DependencyProperty = DependencyProperty.Register("CurrentSheet", GetType(ISheet), GetType(RibbonPredicateBox), New FrameworkPropertyMetadata(AddressOf OnPredicateBaseChanged))
        Public Property CurrentSheet As ISheet
            Get
                Return CType(GetValue(CurrentSheetProperty), ISheet)
            End Get
            Set(value As ISheet)
                SetValue(CurrentSheetProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' Passes Nothing as the report when no sheet is set.
        ''' </summary>
        Public Property PropertiesCommand As Comando = New Comando(Sub() PanelPropiedadesFiltro.AbrirModificarFiltro(PredicateBase, CurrentSheet?.Report))

        ''' <summary>
        ''' Dragging is allowed only while a PredicateBase is assigned.
        ''' </summary>
        Private _DragDropHelper As DragDropHelper = New DragDropHelper(Me, Function() PredicateBase IsNot Nothing)

        Public ReadOnly Property DragDropHelper As DragDropHelper
            Get
                Return _DragDropHelper
            End Get
        End Property

        ''' <summary>
        ''' The payload is keyed by the PredicateBase type, which the container's drop handling
        ''' receives; the base class handler is not called.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseMove(e As MouseEventArgs)
            If DragDropHelper IsNot Nothing AndAlso DragDropHelper.CanDoDragDrop(e) Then DragDropHelper.DoDragDrop(GetType(PredicateBase), PredicateBase)
        End Sub
        ''' <summary>
        ''' The menu is cleared first and rebuilt before the base handler runs, so the menu that
        ''' opens reflects the current predicate and read-only state; Panel is preferred over
        ''' CurrentSheet as the context.
        ''' </summary>
        Protected Overrides Sub OnPreviewMouseRightButtonUp(e As MouseButtonEventArgs)
            PopupMenu = Nothing
            If PredicateBase IsNot Nothing Then
                If Panel IsNot Nothing Then
                    PopupMenu = PredicateBase.CreatePopupMenu(ActualIsReadOnly, Panel, Me)
                Else
                    PopupMenu = PredicateBase.CreatePopupMenu(ActualIsReadOnly, CurrentSheet, Me)
                End If
            End If
            MyBase.OnPreviewMouseRightButtonUp(e)
        End Sub
        ''' <summary>
        ''' Marking the event handled suppresses the tooltip when there is no predicate or its text
        ''' is blank.
        ''' </summary>
        Protected Overrides Sub OnToolTipOpening(e As ToolTipEventArgs)
            Dim tt = PredicateBase?.GetToolTip
            If String.IsNullOrWhiteSpace(tt) Then
                e.Handled = True
            Else
                ToolTip = tt
                MyBase.OnToolTipOpening(e)
            End If
        End Sub
    End Class

End Namespace
