' Shows an arbitrary object as a tree item. Setting Instance builds a PropertyEditor for the
' object's type. It then fills Items with one PropertyNode per property returned by
' CronoProperties, or, in OnlyContentProperty mode, with the item nodes of the content property
' lifted up one level. Each child records its ParentNode and binds its EngineContext to the
' parent's, so a context set on the root flows down the tree. Edits arrive as the editor's "Text"
' change, are written back into the parent's property through ParentNode, and end in a
' ValueChanged event. Drag and drop moves nodes between enumerable editors and content properties,
' refusing drops onto the node itself or into its own subtree.
Imports System.ComponentModel
Imports System.Reflection
Imports ValmeZo
Imports DorsaVel.Xaml.DependencyPropertyAdapters
Imports DorsaVel.Behaviors
Imports Crono.Sql
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data
Imports System.Windows.Media

Namespace Controls
	Public Class InstanceNode
		Inherits TreeViewItem

#Region "Resources"

		''' <summary>
		''' Shared by every node and loaded once, so the instance constructor can take its template
		''' from it.
		''' </summary>
		Protected Shared _Resources As ResourceDictionary

		Protected Shared Sub InitializeResource()
			If _Resources Is Nothing Then
				_Resources = New ResourceDictionary() With {
					.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/InstanceNodeTemplate.xaml", UriKind.Absolute)
				}
			End If
		End Sub

		''' <summary>
		''' Runs before the first node is created, so _Resources is already filled when Sub New
		''' looks up the template.
		''' </summary>
		Shared Sub New()
			InitializeResource()
		End Sub

#End Region

#Region "EngineContext"

		''' <summary>
		''' Has no default value; child nodes receive it only through BindEngineContextFromParent.
		''' </summary>
		Public Shared ReadOnly EngineContextProperty As DependencyProperty = DependencyProperty.Register(
			"EngineContext", GetType(EngineContext), GetType(InstanceNode), New FrameworkPropertyMetadata())
		Public Property EngineContext As EngineContext
			Get
				Return GetValue(EngineContextProperty)
			End Get
			Set(value As EngineContext)
				SetValue(EngineContextProperty, value)
			End Set
		End Property

#End Region

#Region "DisplayMode"

		Public Shared ReadOnly DisplayModeProperty As DependencyProperty = DependencyProperty.Register(
			"DisplayMode", GetType(InstanceNodeDisplayModes), GetType(InstanceNode),
			New FrameworkPropertyMetadata(InstanceNodeDisplayModes.AllProperties))
		Public Property DisplayMode As InstanceNodeDisplayModes
			Get
				Return GetValue(DisplayModeProperty)
			End Get
			Set(value As InstanceNodeDisplayModes)
				SetValue(DisplayModeProperty, value)
			End Set
		End Property

#End Region

#Region "Instance"

		Public Shared ReadOnly InstanceProperty As DependencyProperty =
			DependencyProperty.Register("Instance", GetType(Object), GetType(InstanceNode),
				New FrameworkPropertyMetadata(Sub(a, e) OnInstanceChanged(a, e)))

		Public Property Instance As Object
			Get
				Return GetValue(InstanceProperty)
			End Get
			Set(value As Object)
				SetValue(InstanceProperty, value)
			End Set
		End Property

		''' <summary>
		''' Also reached when OnEditorValueChanged assigns an edited value, so a replaced object
		''' gets a new editor and a rebuilt subtree.
		''' </summary>
		Private Shared Sub OnInstanceChanged(instanceNode As InstanceNode, e As DependencyPropertyChangedEventArgs)
			instanceNode.UpdateEditor()
			instanceNode.GenerateChildren()
		End Sub

#End Region

#Region "Owner"

		Public Shared ReadOnly OwnerProperty As DependencyProperty = DependencyProperty.Register(
			"Owner", GetType(Object), GetType(InstanceNode))

		Public Property Owner As Object
			Get
				Return GetValue(OwnerProperty)
			End Get
			Set(value As Object)
				SetValue(OwnerProperty, value)
			End Set
		End Property

#End Region

#Region "Editor"

		''' <summary>
		''' Only UpdateEditor sets this, through the key; outside code can only read Editor.
		''' </summary>
		Protected Shared ReadOnly EditorPropertyKey As DependencyPropertyKey = DependencyProperty.RegisterReadOnly(
			"Editor", GetType(PropertyEditor), GetType(InstanceNode),
			New FrameworkPropertyMetadata(Sub(a, e) OnEditorChanged(a, e)))

		Public Shared ReadOnly EditorProperty As DependencyProperty = EditorPropertyKey.DependencyProperty

		Public ReadOnly Property Editor() As PropertyEditor
			Get
				Return GetValue(EditorProperty)
			End Get
		End Property

		''' <summary>
		''' Moves the PropertyChanged subscription from the old editor to the new one, so only the
		''' current editor drives OnEditorValueChanged; pn.Editor already returns the new value
		''' here.
		''' </summary>
		Private Shared Sub OnEditorChanged(pn As InstanceNode, e As DependencyPropertyChangedEventArgs)
			If Not e.OldValue Is Nothing Then
				RemoveHandler CType(e.OldValue, IPropertyEditor).PropertyChanged, AddressOf pn.OnEditorValueChanged
			End If
			If Not e.NewValue Is Nothing Then
				AddHandler pn.Editor.PropertyChanged, AddressOf pn.OnEditorValueChanged
			End If
		End Sub

		''' <summary>
		''' The editor is rebuilt only when the editor type or the edited object changes. If
		''' Instance and Editor are both Nothing, both comparisons are Nothing Is Nothing and
		''' nothing happens. If Instance becomes Nothing while an editor exists, the types differ
		''' and Editor is set to Nothing.
		''' </summary>
		Protected Overridable Sub UpdateEditor()
			Dim editorType = Instance?.GetType().GetEditorType()
			If editorType Is Editor?.GetType() AndAlso Instance Is Editor?.Item Then Return
			SetValue(EditorPropertyKey, If(editorType Is Nothing, Nothing, editorType.InvokeConstructor(Instance, Me)))
		End Sub

#End Region

#Region "Icon"

		Public Shared ReadOnly IconProperty As DependencyProperty =
			DependencyProperty.Register(
				"Icon", GetType(ImageSource), GetType(InstanceNode),
				New FrameworkPropertyMetadata(Recursos.BitmapImage("/Resources/img/16x16/application.png")))

		Public Property Icon As ImageSource
			Get
				Return GetValue(IconProperty)
			End Get
			Set(value As ImageSource)
				SetValue(IconProperty, value)
			End Set
		End Property

#End Region

#Region "Children"

		Friend ParentNode As InstanceNode

		Private Shared Sub OnPropertiesChanged(instanceNode As InstanceNode, e As DependencyPropertyChangedEventArgs)
			instanceNode.GenerateChildren()
		End Sub

		Protected Overridable Sub GenerateChildren()
			' Clearing first keeps regeneration from duplicating children; a Nothing instance
			' leaves the node empty.
			Items.Clear()
			If Instance Is Nothing Then Return
			If DisplayMode = InstanceNodeDisplayModes.OnlyContentProperty Then
				GenerateChildrenFromContentProperty()
			Else
				GenerateChildrenFromProperties()
			End If
		End Sub

		Protected Sub GenerateChildrenFromProperties()
			Dim props = Instance.GetType.CronoProperties
			If props Is Nothing Then Return
			Dim cp = ContentProperty()
			For Each prop In props
				' When DisplayMode's underlying value is 0, every property gets a child, the
				' content property included; in any other mode the content property is skipped.
				If DisplayMode = 0 OrElse prop IsNot cp Then
					Items.Add(CreateChild(prop))
				End If
			Next prop
		End Sub

		Friend Function ContentProperty() As PropertyInfo
			Dim obj = Instance
			If obj Is Nothing Then Return Nothing
			' Takes the first property marked with ContentAttribute, or Nothing when there is
			' none.
			Return obj.GetType.CronoProperties.FirstOrDefault(Function(prop) prop.GetAttribute(Of ContentAttribute)() IsNot Nothing)
		End Function

		Protected Sub GenerateChildrenFromContentProperty()
			Dim cp = ContentProperty()
			If cp Is Nothing Then Return
			' The child exists only to reuse CreateChild's expansion and is discarded afterwards.
			' Each item is removed from it before being added here, because a WPF element cannot
			' sit in two items collections at once.
			Dim child = CreateChild(cp) 'child.Items[i] become this.Items[i].
			Dim values = child.Items.Cast(Of InstanceNode)().ToList
			For Each n As InstanceNode In values
				child.Items.Remove(n)
				' With ParentNode pointing here, edits in a lifted node are written into this
				' node's content property by OnEditorValueChanged. Their EngineContext binding
				' still goes through the discarded child, whose own binding points to this node.
				n.ParentNode = Me
				Items.Add(n)
			Next n
		End Sub

		''' <summary>
		''' Every child is a PropertyNode that inherits this node's DisplayMode and has this
		''' Instance as its Owner.
		''' </summary>
		Protected Overridable Function CreateChild(prop As PropertyInfo) As InstanceNode
			Dim node = New PropertyNode() With {
				.DisplayMode = DisplayMode,
				.ParentNode = Me,
				.Property = prop,
				.Owner = Instance
			}
			node.BindEngineContextFromParent(Me)
			Return node
		End Function

		Public Sub BindEngineContextFromParent(parent As InstanceNode)
			'Se busca el engineContext del parent y se asigna a este objecto (bind)
			SetBinding(EngineContextProperty, New Binding("EngineContext") With {
				.Source = parent
				})
		End Sub


#End Region

#Region "ValueChanged"

		Public Event ValueChanged As EventHandler

		''' <summary>
		''' Reacts only to the editor's "Text" change. A different object reference is written into
		''' the property that holds it in the parent. The same reference means the object changed in
		''' place, so only the subtree is rebuilt.
		''' </summary>
		Protected Overridable Sub OnEditorValueChanged(obj As Object, e As PropertyChangedEventArgs)
			If e.PropertyName <> "Text" Then Return

			Dim newValue = Editor.GetValue()
			If Instance IsNot newValue Then
				Dim p As PropertyInfo
				Dim owner As Object
				' The value lives in the parent PropertyNode's Property on its Owner; otherwise it
				' lives in the parent's content property on the parent's Instance.
				If TryCast(ParentNode, PropertyNode)?.Property IsNot Nothing Then
					p = TryCast(ParentNode, PropertyNode)?.Property
					owner = TryCast(ParentNode, PropertyNode)?.Owner
				Else
					p = ParentNode?.ContentProperty()
					owner = ParentNode?.Instance
				End If

				' A Nothing value counts as deletion: the item is removed from the parent's
				' collection and this node leaves the tree.
				If newValue Is Nothing Then
					If p IsNot Nothing Then p.RemoveItemInEnumerableProperty(owner, Instance)
					ParentNode?.Items.Remove(Me)
				Else
					If p IsNot Nothing Then p.ReplaceItemInEnumerableProperty(owner, Instance, newValue)
					' Assigning Instance triggers OnInstanceChanged, which rebuilds the editor and
					' the children for the new object.
					Instance = newValue
				End If

			Else
				GenerateChildren()
			End If
			RaiseEvent ValueChanged(Me, Nothing)
		End Sub

		''' <summary>
		''' Walks up to the root. Each ancestor whose content property is the changed property
		''' regenerates its children, and only the root raises ValueChanged.
		''' </summary>
		Protected Sub RaiseObjectChangedOnRootNode(source As PropertyNode)
			If source.Property Is ContentProperty() Then
				GenerateChildren()
			End If
			If ParentNode IsNot Nothing Then
				ParentNode.RaiseObjectChangedOnRootNode(source)
			Else
				RaiseEvent ValueChanged(Me, Nothing)
			End If
		End Sub

#End Region

#Region "Events"

		Protected Overrides Sub OnMouseDoubleClick(e As MouseButtonEventArgs)
			Dim ai = ExtensionesDeDependencyObject.VisualTreeAncestor(Of ToggleButton)(e.OriginalSource)
			' Forwards the double click only when this node is the event source and no
			' ToggleButton ancestor is found, so clicks on the expander do not open the editor.
			If (e.Source Is Me AndAlso ai Is Nothing) Then Editor?.OnDoubleClick()
		End Sub

		Protected Overrides Sub OnContextMenuOpening(e As ContextMenuEventArgs)
			e.Handled = True
		End Sub


#End Region

#Region "DragDrop"
		''' <summary>
		''' A node can be dragged only while selected and inside a parent whose editor is
		''' enumerable, or when it is shown in OnlyContentProperty mode.
		''' </summary>
		Private Function CanDoDragDrop() As Boolean
			Return IsSelected AndAlso ParentNode IsNot Nothing AndAlso
			 (TypeOf ParentNode.Editor Is IEnumerablePropertyEditor OrElse DisplayMode = InstanceNodeDisplayModes.OnlyContentProperty)
		End Function

		Protected Overrides Sub OnPreviewMouseMove(e As MouseEventArgs)
			' Inside this class, DragDrop names the DragDropHelper field below, not
			' System.Windows.DragDrop.
			If DragDrop.CanDoDragDrop(e) Then
				DragDrop.DoDragDrop(GetType(InstanceNode), Me)
			End If
		End Sub

		Private ReadOnly DragDrop As New DragDropHelper(Me, AddressOf CanDoDragDrop)

		Protected Function AllowDropItem(node As InstanceNode) As Boolean
			' Rejects a missing node, the node itself, and any node that is an ancestor of this
			' one, since dropping there would create a cycle.
			Return (node IsNot Nothing) AndAlso (node IsNot Me) AndAlso Not ImDescendantOf(node)
		End Function

		Private Function ImDescendantOf(node As InstanceNode) As Boolean
			Return ExtensionesDeDependencyObject.VisualTreeDescendants(Of InstanceNode)(node).Contains(Me)
		End Function

		Public Function MyContentPropertyAllowDrop(node As InstanceNode) As Boolean
			Dim cp = ContentProperty()
			' The dropped object must fit the content property's generic element type, and the
			' drop is allowed only in OnlyContentProperty mode.
			Return DisplayMode = InstanceNodeDisplayModes.OnlyContentProperty AndAlso cp IsNot Nothing AndAlso cp.PropertyType.GenericArgumentType.IsAssignableFrom(node.Instance.GetType)
		End Function

		Public Function MyEnumerableEditorAllowDrop(node As InstanceNode) As Boolean
			Return TypeOf Editor Is IEnumerablePropertyEditor AndAlso CType(Editor, IEnumerablePropertyEditor).TypeOfValues.IsAssignableFrom(node.Instance.GetType())
		End Function

		Protected Overrides Sub OnDrop(e As DragEventArgs)
			' Tries three cases in order: add to this node's enumerable editor, add to its content
			' property, or insert next to this node in the parent's collection.
			e.Handled = True
			Dim node As InstanceNode = TryCast(DragDropHelper.DraggingObject, InstanceNode)
			Dim allowDrop = AllowDropItem(node)
			'Add As new Item to this.Instance
			If allowDrop AndAlso MyEnumerableEditorAllowDrop(node) Then
				Dim ev As IEnumerablePropertyEditor = CType(Editor, IEnumerablePropertyEditor)
				Dim child = node.Instance
				node.Editor?.ClearCommand.Execute()
				ev.AddNewItem(node.Instance)

				'drop into content property
			ElseIf allowDrop AndAlso MyContentPropertyAllowDrop(node) Then
				node.Editor?.ClearCommand.Execute()
				'agrego o remplazo porque desconozco la naturaleza de la propiedad que está vinaculada con this.Instance
				ContentProperty.AddNewItemInEnumerableProperty(Instance, node.Instance)
				GenerateChildren()

			ElseIf node IsNot Me AndAlso ParentNode IsNot Nothing Then
				Dim allowDropItemInParent As Boolean = ParentNode.AllowDropItem(node)
				Dim insert As Boolean = False
				If allowDropItemInParent AndAlso ParentNode.MyEnumerableEditorAllowDrop(node) Then
					CType(ParentNode.Editor, IEnumerablePropertyEditor).InsertNode(node, Me)
					insert = True
				ElseIf allowDropItemInParent AndAlso ParentNode.MyContentPropertyAllowDrop(node) Then
					ParentNode.ContentProperty().InsertItemInEnumerableProperty(ParentNode.Instance, node.Instance, Instance)
					ParentNode.GenerateChildren()
					insert = True
				End If
				' Here the dragged node's ClearCommand runs only after a successful insert, while
				' the first two cases run it before adding.
				If insert AndAlso Not node.Parent Is Nothing Then node.Editor?.ClearCommand.Execute()
			End If
		End Sub

#End Region


		Sub New()
			' The template is looked up by the InstanceNode type key in the shared dictionary.
			Template = _Resources(GetType(InstanceNode))
			AllowCopyText.SetAllowCopyText(Me, True)
		End Sub


	End Class


End Namespace
