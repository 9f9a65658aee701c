' Base editor model for one value shown in a WPF property tree. The value is either the whole Item
' or a property of Item; it is read through GetValue and written through SetValue, which then
' raises Text and command-state notifications. Views come from a XAML resource dictionary and are
' bound to the editor itself. A subclass opts into in-place editing through AllowEditMode: F2 on
' the node starts it, Escape, Enter or the editor losing focus end it, and subclasses swap their
' editing view in through GetDisplayView. The generic variant adds a typed Value and an
' EditCommand that opens an editor.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices
Imports Crono.Sql

Namespace Controls

    Public MustInherit Class PropertyEditor
        Implements IPropertyEditor, INotifyPropertyChanged

        ''' <summary>
        ''' This constructor leaves Node and ClearCommand unset. StartEditMode relies on Node.
        ''' </summary>
        Public Sub New(obj As Object)
            Me.Item = obj
        End Sub

        ''' <summary>
        ''' Clear is enabled only while GetValue returns something, and SetValue refreshes that
        ''' check after each write.
        ''' </summary>
        Public Sub New(obj As Object, node As InstanceNode)
            Me.Item = obj
            Me.Node = node
            Me.ClearCommand = New Comando(Common.Language.Literals.Delete, Sub() Me.ClearValue(), Function() Me.GetValue IsNot Nothing)
        End Sub

        Public Sub New(prop As Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            ' Chains to the two-argument constructor, so ClearCommand is built twice; the second
            ' assignment replaces the Delete label with ClearValue for property-bound editors.
            Me.New(obj, node)
            Me.Property = prop
            Me.ClearCommand = New Comando(Common.Language.Literals.ClearValue, Sub() Me.ClearValue(), Function() Me.GetValue IsNot Nothing)
        End Sub

        Public Property [Property] As Reflection.PropertyInfo
        Public Property Item As Object

        Protected WithEvents Node As InstanceNode

        Protected ReadOnly Property EngineContext As Common.EngineContext
            Get
                Return Node?.EngineContext
            End Get
        End Property

        ''' <summary>
        ''' Property-less editors always show the display view, which subclasses may swap during
        ''' editing; property editors show the cached property template.
        ''' </summary>
        Public ReadOnly Property View As System.Windows.FrameworkElement
            Get
                If Me.Property Is Nothing Then
                    Return Me.DisplayView
                Else
                    Return Me.GetView
                End If
            End Get
        End Property

        Public Property ClearCommand As Comando

        Private Sub ClearValue()
            Me.SetValue(Nothing)
        End Sub

        ''' <summary>
        ''' With no Property the editor's Item itself is replaced, so a later GetValue returns
        ''' newValue; otherwise the property on Item is written and Item stays the same object.
        ''' </summary>
        Protected Sub SetValue(newValue As Object)
            If Me.Property Is Nothing Then
                Item = newValue
            Else
                Sql.ExtensionesDePropertyInfo.Set(Me.Property, Me.Item, newValue)
            End If
            Me.RaiseValueChanged()
        End Sub

        Protected Overridable Sub RaiseValueChanged()
            RaisePropertyChanged(NameOf(IPropertyEditor.Text))
            Me.ClearCommand?.RaiseCanExecuteChanged()
        End Sub

        ''' <summary>
        ''' A root node (no parent) in OnlyContentProperty mode borrows the actions of the editor of
        ''' a temporary PropertyNode built for its content property; other root nodes get no
        ''' actions. Non-root nodes, and editors without a node, get bar items built from Commands,
        ''' or Nothing if Commands returns Nothing.
        ''' </summary>
        Public ReadOnly Property Actions As IEnumerable(Of DevExpress.Xpf.Bars.BarItem) Implements IPropertyEditor.Actions
            Get
                If Me.Node IsNot Nothing AndAlso Me.Node.ParentNode Is Nothing Then
                    If Me.Node.DisplayMode = InstanceNodeDisplayModes.OnlyContentProperty AndAlso Me.Node.ContentProperty IsNot Nothing Then
                        Dim cp = New PropertyNode With {
                            .ParentNode = Me.Node,
                            .Property = Me.Node.ContentProperty,
                            .Owner = Me.Item
                        }
                        Return cp.Editor?.Actions
                    Else
                        Return {}
                    End If
                Else
                    Dim cmds = Me.Commands
                    If cmds Is Nothing Then Return Nothing
                    Return DXFunctions.CreateBarItemsIsEnabledBindedToCommand(cmds)
                End If
            End Get
        End Property

        ''' <summary>
        ''' Resolves an editor type for the content property's type and constructs it over the same
        ''' Item with no node; returns Nothing when there is no content property or no editor type.
        ''' </summary>
        Private Function NodeContentPropertyEditor() As PropertyEditor
            Dim cp = Me.Node.ContentProperty
            If cp IsNot Nothing Then
                Dim editorType = ExtensionesDeType.GetEditorType(cp.PropertyType)
                If editorType Is Nothing Then Return Nothing
                Return CType(Common.ExtensionesDeType.InvokeConstructor(editorType, cp, Me.Item, Nothing), PropertyEditor)
            End If
            Return Nothing
        End Function

        Public Overridable Function GetValue() As Object Implements IPropertyEditor.GetValue
            If Me.Property Is Nothing Then
                Return Me.Item
            Else
                Return Common.ExtensionesDePropertyInfo.GetUnderlyingItem(Me.Property, Me.Item)
            End If
        End Function

        Private _View As System.Windows.FrameworkElement
        Private _DefaultDisplay As System.Windows.FrameworkElement

        ''' <summary>
        ''' Loads the resource dictionary once per editor and caches both elements, so later calls
        ''' return the same _View. DataContext is set on _View only; with no Property, _View and
        ''' _DefaultDisplay are the same instance.
        ''' </summary>
        Protected Function GetView() As System.Windows.FrameworkElement
            If _View Is Nothing Then
                Dim resource = New System.Windows.ResourceDictionary()
                resource.Source = New Uri("pack://application:,,,/DorsaVel;component/Controls/PropertyEditors/IPropertyEditorViews.xaml", UriKind.Absolute)

                _DefaultDisplay = CType(CType(resource("instanceDefaultView"), System.Windows.DataTemplate).LoadContent, System.Windows.FrameworkElement)

                If Me.Property Is Nothing Then
                    _View = _DefaultDisplay
                Else
                    _View = CType(CType(resource("propertyDefaultView"), System.Windows.DataTemplate).LoadContent, System.Windows.FrameworkElement)
                End If
                _View.DataContext = Me
            End If

            Return _View
        End Function

        Protected Overridable Function GetDisplayView() As System.Windows.FrameworkElement
            ' _DefaultDisplay is created only inside GetView, so this call ensures it exists.
            If _DefaultDisplay Is Nothing Then GetView()
            Return _DefaultDisplay
        End Function

        Public ReadOnly Property DisplayView As System.Windows.FrameworkElement
            Get
                Return Me.GetDisplayView()
            End Get
        End Property

        Private _IsInEditMode As Boolean

        Public Property IsInEditMode As Boolean
            Get
                Return _IsInEditMode
            End Get
            Protected Friend Set(value As Boolean)
                _IsInEditMode = value
            End Set
        End Property

        Public Overridable Function AllowEditMode() As Object
            Return False
        End Function
        ''' <summary>
        ''' Raising the view notifications makes bindings re-read DisplayView, where subclasses
        ''' return their editor while IsInEditMode is true. The focus step is queued at Render
        ''' priority so it runs after that new view is in the visual tree; it focuses the first
        ''' TextBox found, if any.
        ''' </summary>
        Friend Overridable Sub StartEditMode()
            If Me.IsInEditMode = False Then
                Me.IsInEditMode = True

                RaiseViewsChanged()

                Me.Node.Dispatcher.BeginInvoke(
                    Sub()
                        Dim txt = Me.DisplayView.VisualTreeDescendants(Of System.Windows.Controls.TextBox)().FirstOrDefault
                        If txt IsNot Nothing Then
                            txt.Focus()
                        End If
                    End Sub, System.Windows.Threading.DispatcherPriority.Render)
            End If
        End Sub
        ''' <summary>
        ''' The flag is cleared before focusing the node: moving focus fires the editor's LostFocus,
        ''' which calls EndEditMode(True) again, and the cleared flag turns that second call into a
        ''' no-op instead of committing a cancelled edit.
        ''' </summary>
        Friend Overridable Sub EndEditMode(acceptChanges As Boolean)
            If Me.IsInEditMode = True Then
                Me.IsInEditMode = False

                RaiseViewsChanged()

                Me.Node.Focus()
            End If
        End Sub

        Protected Sub RaiseViewsChanged()
            RaisePropertyChanged(NameOf(DisplayView))
            RaisePropertyChanged(NameOf(View))
        End Sub

        ''' <summary>
        ''' Leaving the editor counts as accepting the edit.
        ''' </summary>
        Protected Sub OnEditorLostFocus(sender As Object, e As System.Windows.RoutedEventArgs)
            Me.EndEditMode(True)
        End Sub

        ''' <summary>
        ''' F2 starts editing only when the subclass allows it. While editing, Escape cancels, Enter
        ''' accepts, and every key-up is marked handled so the node does not act on keys meant for
        ''' the editor.
        ''' </summary>
        Protected Sub OnKeyUp(sender As Object, e As System.Windows.Input.KeyEventArgs) Handles Node.KeyUp
            If e.Key = System.Windows.Input.Key.F2 AndAlso Me.AllowEditMode Then
                Me.StartEditMode()
                e.Handled = True
            ElseIf IsInEditMode Then
                If e.Key = System.Windows.Input.Key.Escape Then
                    Me.EndEditMode(False)
                ElseIf e.Key = System.Windows.Input.Key.Enter Then
                    Me.EndEditMode(True)
                End If
                e.Handled = True
            End If
        End Sub

        Public MustOverride ReadOnly Property Type As Type

        Public Overridable ReadOnly Property ValueForeground As Media.Brush
            Get
                Return PropertyEditor.DefaultForeground
            End Get
        End Property

        Public Overridable ReadOnly Property LabelForeground As Media.Brush
            Get
                Return PropertyEditor.DefaultForeground
            End Get
        End Property

        ''' <summary>
        ''' Both brushes use the same colour; the disabled one differs only by its 0.5 opacity.
        ''' </summary>
        Private Shared ReadOnly DefaultForeground As Media.Brush = New Media.SolidColorBrush(CType(Sql.ExtensionesDeType.CreateFrom(GetType(Media.Color), "#FF3C3C3C", Nothing), Media.Color))
        Protected Shared ReadOnly DisabledForeground As Media.Brush = New Media.SolidColorBrush(CType(Sql.ExtensionesDeType.CreateFrom(GetType(Media.Color), "#FF3C3C3C", Nothing), Media.Color)) With {.Opacity = 0.5}

        ''' <summary>
        ''' Freezing makes the shared brushes read-only, so every editor instance, on any thread,
        ''' can reuse them.
        ''' </summary>
        Shared Sub New()
            DefaultForeground.Freeze()
            DisabledForeground.Freeze()
        End Sub

        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        Public Sub RaisePropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = Nothing)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
        End Sub

        Public MustOverride Function ShowEditor(t As Type) As Object Implements IPropertyEditor.ShowEditor
        Public MustOverride Function Commands() As IEnumerable(Of Comando)

        Public MustOverride Function DisplayText() As String

        ReadOnly Property Text As String Implements IPropertyEditor.Text
            Get
                Return Me.DisplayText
            End Get
        End Property

        Public MustOverride Sub OnDoubleClick() Implements IPropertyEditor.OnDoubleClick
    End Class

    Public MustInherit Class PropertyEditor(Of T)
        Inherits PropertyEditor

        Public Sub New(obj As Object)
            MyBase.New(obj)
            MyClass.EditCommand = New Comando(Common.Language.Literals.Edit, Sub() MyClass.EditValue, Nothing)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
            MyClass.EditCommand = New Comando(Common.Language.Literals.Edit, Sub() MyClass.EditValue, Nothing)
        End Sub

        Public Sub New(prop As Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
            MyClass.EditCommand = New Comando(Common.Language.Literals.Edit, Sub() MyClass.EditValue, Nothing)
        End Sub

        ''' <summary>
        ''' Prefers the runtime type of the current value, then the declared property type, then T;
        ''' for example, a property declared as Object that holds the Integer 5 reports Integer.
        ''' </summary>
        Public Overrides ReadOnly Property Type As Type
            Get
                If Me.Value IsNot Nothing Then Return Me.Value.GetType
                If Me.Property IsNot Nothing Then Return Me.Property.PropertyType
                Return GetType(T)
            End Get
        End Property

        ''' <summary>
        ''' Converts the untyped GetValue result to T.
        ''' </summary>
        Public ReadOnly Property Value As T
            Get
                Return (Me.GetValue)
            End Get
        End Property

        ''' <summary>
        ''' Opens the editor for the current Type and writes back only when AreEqualConverter finds
        ''' the result different, so an unchanged result raises no notifications.
        ''' </summary>
        Public Sub EditValue()
            Dim newValue = Me.ShowEditor(Me.Type)
            If Not Converters.AreEqualConverter.Singleton.Convert(newValue, Nothing, Me.Value, Nothing) Then
                Me.SetValue(newValue)
            End If
        End Sub

        Public Overrides Sub OnDoubleClick()
        End Sub

        Public Overrides Function DisplayText() As String
            Dim val = Me.Value
            If val Is Nothing Then Return Nothing
            Return val.ToString
        End Function

        ''' <summary>
        ''' Value is announced before the base raises Text and refreshes ClearCommand.
        ''' </summary>
        Protected Overrides Sub RaiseValueChanged()
            RaisePropertyChanged(NameOf(PropertyEditor(Of T).Value))
            MyBase.RaiseValueChanged()
        End Sub

        Public Property EditCommand As Comando
    End Class
End Namespace
