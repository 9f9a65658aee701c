' Shows a data model as a table tree, a diagram centred on one selected table, and a list of the
' tables that depend on whichever table is picked inside the diagram. Double-clicks in either tree
' or on a diagram node all lead to SetSelectedItemAndReaplyDiagramSelection, which sets
' PrivateSelectedItem. That setter decides the only value SelectedItem may keep, rebuilds RootNode
' and marks the matching tree nodes. Selection inside the diagram feeds SelectedDiagramTable,
' whose change callback fills ChildrenNodes. The template parts are found in OnApplyTemplate, and
' the handlers and refresh methods use them without null checks.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data
Imports System.Windows.Input
Imports Sydadex
Imports Sydadex.Sql
Imports DorsaVel
Imports DorsaVel.Controls
Imports DorsaVel.SydadexApplication
Imports ValmeZo
Imports Sydadex.Sql.ExtensionesDeObject_Sql
Imports ValmeZo.ExtensionesDeDataModel
Imports DorsaVel.ExtensionesDeDependencyObject
Imports DorsaVel.ExtensionesDeControl
Imports System.Linq

Namespace View
Public Class DataModelDiagramControl : Inherits Control

    Shared Sub New()
        ' The control's default template is the entry keyed by this control's type in a theme
        ' dictionary loaded from the assembly's pack URI; overriding the TemplateProperty metadata
        ' once here applies it to every instance.
        Dim rd As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/SydadexEtl;component/View/Themes/DataModelDiagramControlTemplate.xaml", UriKind.Absolute)}
        TemplateProperty.OverrideMetadata(GetType(DataModelDiagramControl), New FrameworkPropertyMetadata(rd(GetType(DataModelDiagramControl))))
    End Sub

#Region "Properties"

#Region "Project"
    ''' <summary>
    ''' Handed, together with each table, to every tree node and diagram node this control builds.
    ''' </summary>
    Public Shared ReadOnly ProjectProperty As DependencyProperty = DependencyProperty.Register(NameOf(Project), GetType(Proyecto), GetType(DataModelDiagramControl))
    Public Property Project As Proyecto
        Get
            Return GetValue(ProjectProperty)
        End Get
        Set(value As Proyecto)
            SetValue(ProjectProperty, value)
        End Set
    End Property

#End Region

#Region "DataModel"
    ''' <summary>
    ''' Model searched by FindTable and FindTableChildren; UpdateDataModel calls Forget on it before
    ''' refreshing.
    ''' </summary>
    Public Shared ReadOnly DataModelProperty As DependencyProperty = DependencyProperty.Register(NameOf(DataModel), GetType(IDataModel), GetType(DataModelDiagramControl))
    Public Property DataModel As IDataModel
        Get
            Return GetValue(DataModelProperty)
        End Get
        Set(value As IDataModel)
            SetValue(DataModelProperty, value)
        End Set
    End Property

#End Region

#Region "SelectedItem"
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = DependencyProperty.Register(NameOf(SelectedItem), GetType(ITableModel), GetType(DataModelDiagramControl), New FrameworkPropertyMetadata(AddressOf OnSelectedItemPropertyChanged))
    Public Property SelectedItem As ITableModel
        Get
            Return GetValue(SelectedItemProperty)
        End Get
        Set(value As ITableModel)
            SetValue(SelectedItemProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Any value set from outside that differs from PrivateSelectedItem is overwritten with it at
    ''' once, so SelectedItem acts as output only; for example, a binding that pushes table B while
    ''' A is selected leaves SelectedItem at A.
    ''' </summary>
    Private Shared Sub OnSelectedItemPropertyChanged(dmdc As DataModelDiagramControl, e As DependencyPropertyChangedEventArgs)
        If e.NewValue IsNot dmdc.PrivateSelectedItem Then dmdc.SelectedItem = dmdc.PrivateSelectedItem
    End Sub

    Private _PrivateSelectedItem As ITableModel
    Private Property PrivateSelectedItem As ITableModel
        Get
            Return _PrivateSelectedItem
        End Get
        Set(value As ITableModel)
            If value IsNot Me.PrivateSelectedItem Then
                ' The backing field is written before SelectedItem, so the change callback sees a
                ' match and does not revert the new value.
                Me._PrivateSelectedItem = value
                SelectedItem = value

                ' Clearing the selection clears the diagram root; otherwise a new EntityDiagram
                ' for the table is built inside ExecuteLongAction and wrapped with Project as the
                ' root node.
                If value Is Nothing Then
                    SetValue(RootNodePropertyKey, Nothing)
                Else
                    ExecuteLongAction(Sub()
                                          Dim entidad As New EntityDiagram(value, DataModel)
                                          SetValue(RootNodePropertyKey, New DiagramNodeTableModelEtl(entidad, Project))
                                      End Sub, Nothing)
                End If

                ' Tree nodes are matched by instance identity with the new table, so a table
                ' reloaded from the model must be looked up again by Identifier before it reaches
                ' this setter.
                TreeViewTables.MarcarNodos(Function(node As Nodo) TypeOf (node) Is NodeTableModelEtl AndAlso ExtensionesDeObject_Common.Cast(Of NodeTableModelEtl)(node).Table Is value)
            End If

        End Set
    End Property


#End Region

#Region "RootNode"
    ''' <summary>
    ''' Only this class holds the key, so RootNode can be read and bound from outside but set only
    ''' from here.
    ''' </summary>
    Private Shared ReadOnly RootNodePropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly(NameOf(RootNode),
                                            GetType(DiagramNodeTableModel),
                                            GetType(DataModelDiagramControl),
                                            New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly RootNodeProperty As DependencyProperty = RootNodePropertyKey.DependencyProperty

    Public ReadOnly Property RootNode As DiagramNodeTableModel
        Get
            Return GetValue(RootNodeProperty)
        End Get
    End Property

#End Region

#Region "ChildrenNodes"
    ''' <summary>
    ''' Tables that depend on the table selected in the diagram; only
    ''' OnSelectedDiagramTablePropertyChanged sets this property.
    ''' </summary>
    Private Shared ReadOnly ChildrenNodesPropertyKey As DependencyPropertyKey =
        DependencyProperty.RegisterReadOnly(NameOf(ChildrenNodes),
                                            GetType(IEnumerable(Of NodeTableModel)),
                                            GetType(DataModelDiagramControl),
                                            New FrameworkPropertyMetadata(Nothing))
    Public Shared ReadOnly ChildrenNodesProperty As DependencyProperty = ChildrenNodesPropertyKey.DependencyProperty

    Public ReadOnly Property ChildrenNodes As IEnumerable(Of NodeTableModel)
        Get
            Return GetValue(ChildrenNodesProperty)
        End Get
    End Property

#End Region

#Region "SelectedDiagramTable"
    Public Shared ReadOnly SelectedDiagramTableProperty As DependencyProperty = DependencyProperty.Register(NameOf(SelectedDiagramTable), GetType(ITableModel), GetType(DataModelDiagramControl), New FrameworkPropertyMetadata(AddressOf OnSelectedDiagramTablePropertyChanged))
    Public Property SelectedDiagramTable As ITableModel
        Get
            Return GetValue(SelectedDiagramTableProperty)
        End Get
        Set(value As ITableModel)
            ' The public setter always throws; the control changes this value through SetValue on
            ' the dependency property instead.
            Throw New SydadexException(String.Format(ValmeZo.Language.Literals.ThePropertyParameterIsReadOnlyAndItsValueCannotBeSetExternally, NameOf(SelectedDiagramTable)))
        End Set
    End Property

    Private Shared Sub OnSelectedDiagramTablePropertyChanged(dmdc As DataModelDiagramControl, e As DependencyPropertyChangedEventArgs)
        If e.NewValue Is Nothing Then
            dmdc.SetValue(ChildrenNodesPropertyKey, Nothing)
        Else
            ' Children of the new table come from DataModel. A Nothing result becomes an empty
            ' sequence, and each child is wrapped with Project in a NodeTableModelEtl, then
            ' materialised once with ToList.
            dmdc.SetValue(ChildrenNodesPropertyKey, dmdc.DataModel.FindTableChildren(CType(e.NewValue, ITableModel)).EmptyIfNull.Select(Function(child As ITableModel) New NodeTableModelEtl(child, dmdc.Project)).ToList)
        End If
    End Sub

#End Region

#End Region

#Region "TreeViewTables"
    Private WithEvents TreeViewTables As TreeViewExtendido
#End Region

#Region "TreeViewDependantTables"
    Private WithEvents TreeViewDependantTables As TreeViewExtendido
#End Region

#Region "DiagramView"
    Private WithEvents DiagramView As DiagramView

    ''' <summary>
    ''' Does nothing without a model; otherwise the model forgets its state and RefreshTables
    ''' reloads the tree and the selection.
    ''' </summary>
    Public Sub UpdateDataModel()
        If DataModel Is Nothing Then Exit Sub
        DataModel.Forget
        RefreshTables()
    End Sub

    Sub RefreshTables()
        TreeViewTables.NodoPadre.Actualizar
        ' The selected table is looked up again by Identifier, so the selection and the diagram
        ' use the instance that the refreshed model now returns.
        If PrivateSelectedItem IsNot Nothing Then SetSelectedItemAndReaplyDiagramSelection(DataModel.FindTable(PrivateSelectedItem.Identifier))
    End Sub

#End Region

    ''' <summary>
    ''' Changes the main selection while trying to keep the table that was selected inside the
    ''' diagram. If the new selection left SelectedDiagramTable empty, the new diagram is searched
    ''' for a node that shows the previous table. If one is found, it is reselected; if not,
    ''' SelectedDiagramTable is cleared. If SelectedDiagramTable now holds a different table than
    ''' before, it is cleared.
    ''' </summary>
    Private Sub SetSelectedItemAndReaplyDiagramSelection(newSelectedItem As ITableModel)
        Dim previousDiagramSelectedTable As ITableModel = SelectedDiagramTable
        PrivateSelectedItem = newSelectedItem
        If previousDiagramSelectedTable IsNot Nothing AndAlso SelectedDiagramTable Is Nothing Then
            Dim diagramNode As MindFusion.Diagramming.Wpf.DiagramNode = DiagramView.Nodes.FirstOrDefault(Function(n As MindFusion.Diagramming.Wpf.DiagramNode) TypeOf n Is DiagramNodeTableModel AndAlso ExtensionesDeObject_Common.Cast(Of DiagramNodeTableModel)(n).EntityDiagram.Table Is previousDiagramSelectedTable)
            If diagramNode Is Nothing Then
                SetValue(SelectedDiagramTableProperty, Nothing)
            Else
                ' A visible control gets the node added to the selection at once; a hidden one has
                ' the add queued at Render priority.
                If IsVisible Then
                    DiagramView.SelectedItems.Add(diagramNode)
                Else
                    Dispatcher.BeginInvoke(Sub() DiagramView.SelectedItems.Add(diagramNode), System.Windows.Threading.DispatcherPriority.Render)
                End If
            End If
        ElseIf previousDiagramSelectedTable IsNot SelectedDiagramTable Then
            SetValue(SelectedDiagramTableProperty, Nothing)
        End If
    End Sub

    Private Sub OnTreeViewMouseTablesDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles TreeViewTables.MouseDoubleClick
        ' Only visual elements can be walked up to the NodeTableModelEtl that holds the clicked
        ' table; clicks outside such a node are ignored.
        If TypeOf e.OriginalSource IsNot DependencyObject Then Exit Sub
        Dim nodeTabla As NodeTableModelEtl = CType(e.OriginalSource, DependencyObject).VisualTreeAncestor(Of NodeTableModelEtl)
        If nodeTabla Is Nothing Then Exit Sub
        SetSelectedItemAndReaplyDiagramSelection(nodeTabla.Table)
    End Sub

#Region "OnTreeViewTablesNodoPadreChanged"
    Private Sub OnTreeViewTablesNodoPadreChanged(sender As Object, e As EventArgs) Handles TreeViewTables.NodoPadreChanged
        ' A new tree root means new table instances, so the current SelectedItem is resolved again
        ' by Identifier before it is reapplied.
        If TreeViewTables.NodoPadre IsNot Nothing AndAlso Me.SelectedItem IsNot Nothing Then
            Dim table As ITableModel = DataModel.FindTable(Me.SelectedItem.Identifier)
            SetSelectedItemAndReaplyDiagramSelection(table)
        End If
    End Sub

#End Region

    Private Sub OnTreeViewDependantTablesMouseDoubleClick(sender As Object, e As MouseButtonEventArgs) Handles TreeViewDependantTables.MouseDoubleClick
        If TypeOf e.OriginalSource IsNot DependencyObject Then Exit Sub
        Dim nodeTabla As NodeTableModelEtl = CType(e.OriginalSource, DependencyObject).VisualTreeAncestor(Of NodeTableModelEtl)
        If nodeTabla Is Nothing Then Exit Sub
        SetSelectedItemAndReaplyDiagramSelection(nodeTabla.Table)
    End Sub

    Private Sub DiagramView_NodeDoubleClicked(sender As Object, e As MindFusion.Diagramming.Wpf.NodeEventArgs) Handles DiagramView.NodeDoubleClicked
        ' The root node already shows the selected table, so only other table nodes change the
        ' selection.
        If e.Node IsNot RootNode AndAlso TypeOf e.Node Is DiagramNodeTableModel Then
            Dim nodo As DiagramNodeTableModel = e.Node
            SetSelectedItemAndReaplyDiagramSelection(nodo.EntityDiagram.Table)
        End If
    End Sub

#Region "OnDiagramNodeSelected"
    ' Selected node
    Private Sub DiagramView_SelectionChanged(sender As Object, e As DiagramView.SelectionChangedEventArgs) Handles DiagramView.SelectionChanged
        ' Takes the first table node in the current selection. With none, the null-conditional
        ' chain yields Nothing, which clears SelectedDiagramTable and, through its callback,
        ' ChildrenNodes.
        Dim dn As DiagramNodeTableModel = e.CurrentSelection.FirstOrDefaultOfType(Of DiagramNodeTableModel)
        Me.SetValue(SelectedDiagramTableProperty, dn?.EntityDiagram?.Table)
    End Sub

#End Region

    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        ' Assigning the WithEvents fields here attaches the Handles methods to the template's
        ' named parts.
        TreeViewTables = Me.FindTemplateElement(Of TreeViewExtendido)("PART_TreeViewTables")
        TreeViewDependantTables = Me.FindTemplateElement(Of TreeViewExtendido)("PART_TreeViewDependantTables")
        DiagramView = Me.FindTemplateElement(Of DiagramView)("PART_DiagramView")

        Dim be As BindingExpression = GetBindingExpression(SelectedItemProperty)
        ' Only a OneWayToSource binding on SelectedItem is accepted and any other mode throws;
        ' with no binding at all, the comparison yields Nothing, which If treats as False, so that
        ' case passes.
        If be?.ParentBinding?.Mode <> BindingMode.OneWayToSource Then Throw New SydadexException(String.Format(ValmeZo.Language.Literals.ThePropertyParameterIsReadOnlyAndCannotBeSetByBinding, NameOf(SelectedDiagramTable)))
    End Sub

End Class
End Namespace
