' Draws one table of a SQL diagram as a templated node and links it to the nodes for the diagram's
' join paths. The constructor styles the node from its IDiagram and fills the icon strip.
' CargarHijos walks SqlDiagram.Paths, reuses or creates child nodes, and adds one link per join.
' ActualizarLink restyles a link each time its join raises RelacionVerificada, always starting
' from ResetShape.
Imports Crono.Sql
Imports ValmeZo
Imports System.Collections.ObjectModel
Imports System.Windows.Media
Imports System.Windows.Media.Imaging
Imports System.Windows.Input
Imports System.ComponentModel
Imports System.Windows.Threading
Imports MindFusion.Diagramming.Wpf
Imports ValmeZo.Language
Imports System.Windows

Public Class DiagramNodeBase
    Inherits MindFusion.Diagramming.Wpf.TemplatedNode
    Implements IMindFusionDiagramNode

    Public Shared ReadOnly ImageProperty As DependencyProperty = DependencyProperty.Register("Image", GetType(ImageSource), GetType(DiagramNodeBase))
    Private _ImageCollection As New ObservableCollection(Of ImageInformation)
    ''' <summary>
    ''' Loaded once from the theme dictionary in the shared constructor and assigned to every
    ''' instance as its template.
    ''' </summary>
    Private Shared ReadOnly DiagramNodeTemplate As DataTemplate

    Protected Shared ReadOnly RootBrush As SolidColorBrush
    Protected Shared ReadOnly ChildBrush As SolidColorBrush
    Protected Shared ReadOnly ViewBrush As SolidColorBrush
    Protected Shared ReadOnly NotVerificableRelationBrush As SolidColorBrush, RelationCorrectlyVerifiedBrush As SolidColorBrush
    Protected Shared ReadOnly RepeatedChildBrush As SolidColorBrush = Brushes.LightGray

    Protected ReadOnly Diagram As MindFusion.Diagramming.Wpf.Diagram
    Protected ReadOnly DragDropHelper As DragDropHelper
    Protected ConstructorHijos As Func(Of IDiagram, DiagramNodeBase)
    Protected AllowDrag As Boolean

    Shared Sub New()
        ' The resource is looked up by the type key, so the dictionary must hold a template keyed
        ' by DiagramNodeBase.
        DiagramNodeTemplate = (New ResourceDictionary() With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/DiagramNodeTemplate.xaml", UriKind.Absolute)})(GetType(DiagramNodeBase))

        RootBrush = New SolidColorBrush(Color.FromRgb(255, 100, 74))
        ChildBrush = New SolidColorBrush(Color.FromRgb(172, 205, 255))
        ViewBrush = New SolidColorBrush(Color.FromRgb(212, 234, 255))
        NotVerificableRelationBrush = New SolidColorBrush(Color.FromRgb(0, 138, 239))
        RelationCorrectlyVerifiedBrush = New SolidColorBrush(Color.FromRgb(255, 102, 0))

        RootBrush.Freeze()
        ChildBrush.Freeze()
        ViewBrush.Freeze()
        NotVerificableRelationBrush.Freeze()
        RelationCorrectlyVerifiedBrush.Freeze()
    End Sub

#Region "Properties"
    Public Property Image As ImageSource
        Get
            Return GetValue(ImageProperty)
        End Get
        Set(value As ImageSource)
            SetValue(ImageProperty, value)
        End Set
    End Property

    Public ReadOnly Property ImageCollection As ObservableCollection(Of ImageInformation)
        Get
            Return _ImageCollection
        End Get
    End Property

    Public Property IconsBackground As Brush
    Public Property TextVAlign As VerticalAlignment
    Public Property TextFontSize As Double
    Public Property TextFontWeight As FontWeight
    Public ReadOnly Property RootTable As ITable
        Get
            ' The root is the single node with no incoming links. Every node must be a
            ' DiagramNodeBase, SingleOrDefault throws when two or more nodes qualify, and when
            ' none qualifies the result is Nothing.
            Return Diagram.Nodes.Select(Function(node) DirectCast(node, DiagramNodeBase)).Where(Function(node) node.IncomingLinks.Count = 0).SingleOrDefault?.Table
        End Get
    End Property

    Private _ValmeZoJoin As JoinBase
    ''' <summary>
    ''' Converts a join that is not a JoinBase into a JoinBase clone with the same catalog, and
    ''' caches that clone. A JoinBase join, or Nothing for the root, is returned as is.
    ''' </summary>
    Public ReadOnly Property ValmeZoJoin As JoinBase
        Get
            If _ValmeZoJoin IsNot Nothing Then
                Return _ValmeZoJoin
            ElseIf SqlDiagram.Join IsNot Nothing AndAlso Not TypeOf SqlDiagram.Join Is JoinBase Then
                _ValmeZoJoin = SqlDiagram.Join.CronoClone
                _ValmeZoJoin.Catalog = SqlDiagram.Join.Catalog
                Return _ValmeZoJoin
            Else
                Return SqlDiagram.Join
            End If
        End Get
    End Property
    Public ReadOnly Property Table As ITable
        Get
            Return SqlDiagram.Table
        End Get
    End Property
    Public ReadOnly SqlDiagram As IDiagram
#End Region
    Public Sub New(sqlDiagram As IDiagram, diagram As MindFusion.Diagramming.Wpf.Diagram)
        MyBase.Template = DiagramNodeTemplate
        Me.SqlDiagram = sqlDiagram
        Me.Diagram = diagram
        ' The lambda reads AllowDrag at drag time, so later changes to the field still take
        ' effect.
        Me.DragDropHelper = New DragDropHelper(Me, Function() AllowDrag)

        ' Default child factory; a subclass can replace it so that CargarHijos builds children of
        ' its own type.
        Me.ConstructorHijos = Function(child) New DiagramNodeBase(child, diagram)

        MyBase.Bounds = New Rect(Nothing, Nothing, 129, 87)
        MyBase.TextAlignment = TextAlignment.Center
        Me.TextVAlign = VerticalAlignment.Center
        Me.TextFontWeight = FontWeights.DemiBold
        Me.TextFontSize = 14
        MyBase.TextBrush = Brushes.Black
        Me.IconsBackground = New SolidColorBrush(Color.FromRgb(55, 116, 195))

        ' A diagram with no join is the root table and gets the root colour; every other node gets
        ' the child colour.
        If SqlDiagram.Join Is Nothing Then MyBase.Brush = RootBrush Else MyBase.Brush = ChildBrush
        MyBase.Text = SqlDiagram.Table.TableName

        MyBase.Expandable = SqlDiagram.Paths.Count > 0

        Me.RefreshImageCollection()
    End Sub

#Region "Subroutines"
    ''' <summary>
    ''' Clears the icons and rebuilds them in a fixed order: materialization, then the WHERE filter
    ''' with its SQL as text, then the security restriction. A table with none of these shows no
    ''' icons.
    ''' </summary>
    Protected Sub RefreshImageCollection()
        Me.ImageCollection.Clear()

        If Table.Materialize Then ImageCollection.Add(New ImageInformation(Recursos.BitmapImage("/Resources/img/16x16/tables.png"), Literals.TheTableIsMaterializing))
        If Table.WhereClause IsNot Nothing Then ImageCollection.Add(New ImageInformation(Recursos.BitmapImage("/Resources/img/16x16/funnel.png"), Table.WhereClause.CronoSql))
        If Table.SecurityJoin IsNot Nothing Then _
            ImageCollection.Add(New ImageInformation(Recursos.BitmapImage("/Resources/img/16x16/key1.png"), Literals.UsesSecurityRestriction))
    End Sub

    ''' <summary>
    ''' Adds a node and a link for each join path, unless a node already holds that exact join or a
    ''' link is already tagged with the path's join. With AvoidRepeatTables set, a path whose table
    ''' is already drawn links to the existing node. Otherwise a new node is added, and it is greyed
    ''' if it is not reachable from the centre.
    ''' </summary>
    Public Overridable Sub CargarHijos() Implements IMindFusionDiagramNode.CargarHijos
        For Each subDiagram In SqlDiagram.Paths
            Dim subJoin As JoinBase = PathJoin(subDiagram)
            If Not Diagram.Nodes.Any(Function(n) DirectCast(n, DiagramNodeBase).SqlDiagram.Join Is subDiagram.Join) AndAlso
                Not Diagram.Links.Any(Function(l) l.Tag Is subJoin) Then
                Dim todrawNode As DiagramNodeBase = Diagram.Nodes.FirstOrDefault(Function(n) DirectCast(n, DiagramNodeBase).Table Is subDiagram.Table)

                If todrawNode Is Nothing Then
                    todrawNode = NewSubNode(subDiagram)
                Else
                    If Not Diagram.AvoidRepeatTables Then todrawNode = NewSubNode(subDiagram)
                End If

                If Not subDiagram.IsReachableFromCenter AndAlso Not Diagram.AvoidRepeatTables Then todrawNode.Brush = RepeatedChildBrush

                ' A freshly created node owns subDiagram, so the link uses that node's
                ' ValmeZoJoin; a reused node keeps the cached path join.
                If todrawNode.SqlDiagram Is subDiagram Then subJoin = todrawNode.ValmeZoJoin

                Dim link = CrearEnlaceCon(todrawNode, subJoin)
                CustomizarLink(link, subJoin)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Cache keyed by the original join, so that repeated expansions compare links against the same
    ''' JoinBase instance.
    ''' </summary>
    Private ReadOnly _PathJoins As New Dictionary(Of IJoin, JoinBase)
    ''' <summary>
    ''' Returns a JoinBase join unchanged; any other join is cloned with its catalog copied, and the
    ''' result is cached per join.
    ''' </summary>
    Private Function PathJoin(subDiagram As IDiagram) As JoinBase
        Dim join As JoinBase = Nothing
        If Not _PathJoins.TryGetValue(subDiagram.Join, join) Then
            If TypeOf subDiagram.Join Is JoinBase Then
                join = DirectCast(subDiagram.Join, JoinBase)
            Else
                join = subDiagram.Join.CronoClone
                join.Catalog = subDiagram.Join.Catalog
            End If
            _PathJoins(subDiagram.Join) = join
        End If
        Return join
    End Function

    Private Function NewSubNode(subDiagram As IDiagram) As DiagramNodeBase
        Dim subNodo = ConstructorHijos(subDiagram)
        Diagram.AddNodo(subNodo)
        Return subNodo
    End Function

    Protected Overridable Function LinkCommands(link As MindFusion.Diagramming.Wpf.DiagramLink, join As JoinBase) As IEnumerable(Of Comando)
        Return {join.NewShowVerificationErrorsCommand, join.NewVerifyCommand}
    End Function

    Protected Overridable Sub CustomizarLink(link As MindFusion.Diagramming.Wpf.DiagramLink, rel As JoinBase)
        ActualizarLink(link, rel)

        ' Repaints this link whenever the join reports a verification, using the captured link and
        ' join.
        AddHandler rel.RelacionVerificada, Sub() ActualizarLink(link, rel)

        DevExpress.Xpf.Bars.BarManager.SetDXContextMenu(link,
            DXFunctions.CrearPopUpMenu(DXFunctions.CreateBarItems(LinkCommands(link, rel), True)))
    End Sub

    ''' <summary>
    ''' Rebuilds the link's look from scratch: ResetShape clears earlier styling, and a foreign-key
    ''' join gets a thicker line and a larger head. Colour then goes by priority: verification
    ''' skipped, integrity verified by FK, verified with or without error, and otherwise the
    ''' join-type defaults. For example, a verified join with an error is red even if it uses a
    ''' foreign key.
    ''' </summary>
    Protected Shared Sub ActualizarLink(link As MindFusion.Diagramming.Wpf.DiagramLink, rel As JoinBase)
        ResetShape(link, rel)

        If rel.IsUsingForeignKey Then
            link.StrokeThickness = 5
            link.HeadShapeSize = 25
            If link.StrokeDashStyle IsNot Nothing AndAlso link.StrokeDashStyle.Dashes.Count > 0 Then link.StrokeDashStyle = New DashStyle(New Double() {2, 0, 0, 2}, 0)
        End If

        If rel.AvoidVerification Then
            link.SetBrush(NotVerificableRelationBrush)
        ElseIf rel.IsReferencialIntegrityVerifiedByFK Then
            link.SetBrush(Brushes.LimeGreen)
        ElseIf rel.EstaVerificado Then
            If rel.TieneError Then
                link.SetBrush(Brushes.Red)
            Else
                link.SetBrush(RelationCorrectlyVerifiedBrush)
            End If
        Else
            SetDefaultLinkColors(link, rel)
        End If
    End Sub

    ''' <summary>
    ''' Creates the link from this node to the child and tags it with the join, so that CargarHijos
    ''' can detect links already drawn.
    ''' </summary>
    Private Function CrearEnlaceCon(subNodo As IMindFusionDiagramNode, rel As IJoin) As MindFusion.Diagramming.Wpf.DiagramLink
        Dim result = Diagram.Factory.CreateDiagramLink(Me, subNodo)
        result.Tag = rel
        result.Dynamic = True
        result.RetainForm = True
        result.HeadShape = ArrowHeads.Triangle

        SetDefaultLinkColors(result, rel)

        Return result
    End Function

    ''' <summary>
    ''' Restores thickness 1, head size 19 and a solid line before any state styling is layered on.
    ''' </summary>
    Private Shared Sub ResetShape(link As MindFusion.Diagramming.Wpf.DiagramLink, rel As JoinBase)
        link.StrokeThickness = 1
        link.HeadShapeSize = 19
        link.StrokeDashStyle = New DashStyle()
        SetDefaultLinkColors(link, rel)
    End Sub

    ''' <summary>
    ''' The line is black by default. Left and full outer joins are dashed, cross joins are drawn
    ''' transparent, and other joins stay solid.
    ''' </summary>
    Private Shared Sub SetDefaultLinkColors(link As MindFusion.Diagramming.Wpf.DiagramLink, rel As JoinBase)
        link.Brush = Brushes.Black

        If rel.JoinType = JoinType.Left_Outer_Join Or rel.JoinType = JoinType.Full_Outer_Join Then
            link.StrokeDashStyle = New DashStyle(New Double() {5, 0, 0, 5}, 0)
        ElseIf rel.JoinType = JoinType.Cross_Join Then
            link.SetBrush(Brushes.Transparent)
        End If
    End Sub

    Public Overridable Sub OnNodoPreviewMouseMove(e As MouseEventArgs)
        ' The drag carries the node text as plain text and the table as ITable data for drop
        ' targets.
        If DragDropHelper.CanDoDragDrop(e) Then DragDropHelper.DoDragDrop(DataFormats.Text, MyBase.Text, GetType(ITable), Table)
    End Sub
#End Region
End Class
