' Extends the WPF TreeView so that one root Nodo drives what the tree shows. The root is either
' assigned directly or built by reflection from a type and constructor arguments. The tree also
' provides search filtering, node marking, drop forwarding and a two-way selected value. Setting
' NodoPadre is the central path: its change callback rebuilds Items, either with the root itself
' or with the root's children moved into the tree, and wires its update and change notifications.
' Selection flows both ways through BindableSelectedValue, guarded by _IsChangingSelection so
' programmatic selection does not echo back. The search and unmark features rely on template parts
' found in OnApplyTemplate.
Imports System.Collections.Concurrent
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports ValmeZo
Imports Crono.Sql

Namespace Controls
Public Class TreeViewExtendido
    Inherits TreeView

    ''' <summary>
    ''' Template part PART_SearchBox, which stays Nothing until OnApplyTemplate runs, so filtering
    ''' needs the template applied first.
    ''' </summary>
    Private CuadroBusqueda As TextBoxConBoton

    #Region "FilterCommand"

    Private _FilterCommand As Comando
    Public ReadOnly Property FilterCommand As Comando
        Get
            Return _FilterCommand
        End Get
    End Property

    ''' <summary>
    ''' Empties the search box and refilters, which with empty text filters on the pattern "**".
    ''' </summary>
    Private _ClearFilterCommand As Comando
    Public ReadOnly Property ClearFilterCommand As Comando
        Get
            Return _ClearFilterCommand
        End Get
    End Property

    #End Region

#Region "Mostrar Cuadro de Búsqueda"

    ''' <summary>
    ''' Whether the search box is shown; Ctrl+F in CatchOnKeyDown toggles it.
    ''' </summary>
    Public Shared ReadOnly MostrarCuadroBusquedaProperty As DependencyProperty = DependencyProperty.Register(
        "MostrarCuadroBusqueda", GetType(Boolean), GetType(TreeViewExtendido), New PropertyMetadata(False))

    Public Property MostrarCuadroBusqueda As Boolean
        Get
            Return GetValue(MostrarCuadroBusquedaProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(MostrarCuadroBusquedaProperty, value)
        End Set
    End Property

#End Region

#Region "Auto Load Children On Search"

    ''' <summary>
    ''' Passed to Nodo.FiltrarElementos as its third argument on every filter; defaults to True.
    ''' </summary>
    Public Shared ReadOnly AutoLoadChildrenOnSearchProperty As DependencyProperty = DependencyProperty.Register(
        "AutoLoadChildrenOnSearch", GetType(Boolean), GetType(TreeViewExtendido), New PropertyMetadata(True))

    Public Property AutoLoadChildrenOnSearch As Boolean
        Get
            Return GetValue(AutoLoadChildrenOnSearchProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(AutoLoadChildrenOnSearchProperty, value)
        End Set
    End Property

#End Region

#Region "Bindable Selected Value"

    ''' <summary>
    ''' Writable mirror of the read-only TreeView.SelectedValue, so a binding can both read and set
    ''' the selection; each change runs SelectBindableSelectedValue.
    ''' </summary>
    Public Shared ReadOnly BindableSelectedValueProperty As DependencyProperty = DependencyProperty.Register(
        "BindableSelectedValue", GetType(Object), GetType(TreeViewExtendido),
        New FrameworkPropertyMetadata(AddressOf OnBindableSelectedValuePropertyChanged))


    Public Property BindableSelectedValue As Object
        Get
            Return GetValue(BindableSelectedValueProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(BindableSelectedValueProperty, value)
        End Set
    End Property

    Private Shared Sub OnBindableSelectedValuePropertyChanged(tv As TreeViewExtendido,
                                                              e As DependencyPropertyChangedEventArgs)
        tv.SelectBindableSelectedValue()

    End Sub

    ''' <summary>
    ''' Selects the node matching BindableSelectedValue. Without SelectedValuePath, the node object
    ''' itself must be the value. With a path, the node's property of that name is read by
    ''' reflection and compared with Object.Equals, and nodes lacking it never match. When nothing
    ''' matches, the current selection is kept.
    ''' </summary>
    Private Sub SelectBindableSelectedValue()
        ' Reference comparison: the search is skipped only when the tree already holds that very
        ' object.
        If SelectedValue IsNot BindableSelectedValue Then

            ' Set so that OnSelectedItemChanged does not write the intermediate deselection back
            ' into BindableSelectedValue.
            _IsChangingSelection = True

            Dim nodoSeleccionado = CType(SelectedItem, Nodo)
            Dim foundNodo As Nodo

            Dim cond As Func(Of Nodo, Boolean)
            If SelectedValuePath.IsNullOrEmpty Then
                cond = Function(n) n Is BindableSelectedValue
            Else
                cond = Function(n)
                           Dim prop = n?.GetType.GetProperty(SelectedValuePath)
                           If prop IsNot Nothing Then
                               Return Object.Equals(prop.GetValue(n), BindableSelectedValue)
                           Else
                               Return False
                           End If
                       End Function
            End If

            foundNodo = ExtensionesDeItemsControls.TodosLosSubNodos(Of Nodo)(Me, True).FirstOrDefault(cond)
            If foundNodo IsNot Nothing Then
                If nodoSeleccionado IsNot Nothing Then nodoSeleccionado.IsSelected = False
                foundNodo.IsSelected = True
                ' Bastante feíllo, pero asegura que siempre los nodos se sitúen en la zona visible del TreeView
                Dispatcher.BeginInvoke(
                                    Sub()
                                        ' Queued at Render priority, so it runs after this method
                                        ' returns and after the flag below is cleared.
                                        foundNodo.Focus()
                                    End Sub,
                                    System.Windows.Threading.DispatcherPriority.Render)
            End If

            _IsChangingSelection = False

        End If
    End Sub

    ''' <summary>
    ''' True only while SelectBindableSelectedValue changes IsSelected on nodes.
    ''' </summary>
    Private _IsChangingSelection As Boolean

    ''' <summary>
    ''' While the flag is set, the base call is skipped too, so SelectedItemChanged is not raised
    ''' for programmatic selection. A user selection copies SelectedValue into
    ''' BindableSelectedValue, which re-enters SelectBindableSelectedValue but finds that value
    ''' already selected.
    ''' </summary>
    Protected Overrides Sub OnSelectedItemChanged(e As RoutedPropertyChangedEventArgs(Of Object))
        If Not _IsChangingSelection Then
            BindableSelectedValue = SelectedValue
            MyBase.OnSelectedItemChanged(e)
        End If

    End Sub

#End Region

#Region "Nodos Marcados"

    ''' <summary>
    ''' Only this class and derived classes can set this through the key. MarcarNodos fills it, and
    ''' DesmarcarNodos resets it to Nothing.
    ''' </summary>
    Private Shared ReadOnly NodosMarcadosPropertyKey As DependencyPropertyKey =
        Dependencyproperty.RegisterReadOnly(
           "NodosMarcados", GetType(IList(Of Nodo)), GetType(TreeViewExtendido), New FrameworkPropertyMetadata(Nothing))

    Public Shared ReadOnly NodosMarcadosProperty As DependencyProperty = NodosMarcadosPropertyKey.DependencyProperty

    Public Property NodosMarcados As IList(Of Nodo)
        Get
            Return CType(GetValue(NodosMarcadosProperty), IList(Of Nodo))
        End Get
        Protected Set(value As IList(Of Nodo))
            SetValue(NodosMarcadosPropertyKey, value)
        End Set
    End Property

#End Region

#Region "Nodo Padre"

    ''' <summary>
    ''' Root of the displayed content; every change goes through NodoPadre_Cambiado, which rebuilds
    ''' Items.
    ''' </summary>
    Public Shared ReadOnly NodoPadreProperty As DependencyProperty = DependencyProperty.Register(
        "NodoPadre", GetType(Nodo), GetType(TreeViewExtendido), New PropertyMetadata(AddressOf NodoPadre_Cambiado))

    Public Property NodoPadre As Nodo
        Get
            Return CType(GetValue(NodoPadreProperty), Nodo)
        End Get
        Set(value As Nodo)
            SetValue(NodoPadreProperty, value)
        End Set
    End Property

#End Region

#Region "Nodo Padre Dinámico"

    ''' <summary>
    ''' Type of the root to construct by reflection; a change rebuilds through
    ''' CreateNewNodoPadreDinamico.
    ''' </summary>
    Public Shared ReadOnly TipoNodoDinamicoProperty As DependencyProperty = DependencyProperty.Register(
        "TipoNodoDinamico", GetType(Type), GetType(TreeViewExtendido),
        New FrameworkPropertyMetadata(AddressOf OnTipoNodoDinamicoPropertyChanged))

    Public Property TipoNodoDinamico As Type
        Get
            Return CType(GetValue(TipoNodoDinamicoProperty), Type)
        End Get
        Set(ByVal value As Type)
            SetValue(TipoNodoDinamicoProperty, value)
        End Set
    End Property

    Private Shared Sub OnTipoNodoDinamicoPropertyChanged(tv As TreeViewExtendido,
                                                         e As DependencyPropertyChangedEventArgs)

        tv.CreateNewNodoPadreDinamico()
    End Sub

    ''' <summary>
    ''' Lets CreateNewNodoPadreDinamico build a root through the parameterless constructor when
    ''' NodoPadreDinamico is Nothing. Its values are Booleans, so its callback never takes the
    ''' IEnumerable shortcut and always rebuilds.
    ''' </summary>
    Public Shared ReadOnly AllowNullParameterProperty As DependencyProperty = DependencyProperty.Register(
        "AllowNullParameter", GetType(Boolean), GetType(TreeViewExtendido),
        New PropertyMetadata(AddressOf NodoPadreDinamico_Cambiado))

    Public Property AllowNullParameter As Boolean
        Get
            Return GetValue(AllowNullParameterProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(AllowNullParameterProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Constructor argument for TipoNodoDinamico: Nothing, a single value, or an array whose
    ''' elements become separate arguments.
    ''' </summary>
    Public Shared ReadOnly NodoPadreDinamicoProperty As DependencyProperty = DependencyProperty.Register(
        "NodoPadreDinamico", GetType(Object), GetType(TreeViewExtendido),
        New PropertyMetadata(AddressOf NodoPadreDinamico_Cambiado))

    Public Property NodoPadreDinamico As Object
        Get
            Return GetValue(NodoPadreDinamicoProperty)
        End Get
        Set(ByVal value As Object)
            SetValue(NodoPadreDinamicoProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Decides whether a missing constructor clears the root or keeps it; it has no callback, so
    ''' changing it alone rebuilds nothing.
    ''' </summary>
    Public Shared ReadOnly LimpiarConConstructorNuloProperty As DependencyProperty = DependencyProperty.Register(
        "LimpiarConConstructorNulo", GetType(Boolean), GetType(TreeViewExtendido))

    Public Property LimpiarConConstructorNulo As Boolean
        Get
            Return GetValue(LimpiarConConstructorNuloProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(LimpiarConConstructorNuloProperty, value)
        End Set
    End Property

#End Region

#Region "Métodos Privados"

    ''' <summary>
    ''' Rebuilds the tree for a new root. Handlers on the old root are detached under the same
    ''' MostrarComoPadre test used when attaching them. Items are cleared first, so neither branch
    ''' appends to the previous content.
    ''' </summary>
    Private Shared Sub NodoPadre_Cambiado(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Tree = CType(obj, TreeViewExtendido)

        Tree.Items.Clear()

        If e.OldValue IsNot Nothing Then
            Dim nodoAnterior = CType(e.OldValue, Nodo)
            If Not nodoAnterior.MostrarComoPadre Then RemoveHandler nodoAnterior.SubNodosActualizados, AddressOf Tree.OnRootNodeUpdated
        End If

        If Tree.NodoPadre IsNot Nothing Then
            ' A root shown as parent becomes the tree's only item. It is first removed from its
            ' own parent's Items, since an element can have only one logical parent.
            If Tree.NodoPadre.MostrarComoPadre Then
                ' El nodo padre para su propio padre para que le diga a su padre que lo retire.
                If Tree.NodoPadre.NodoPadre IsNot Nothing Then
                    Tree.NodoPadre.NodoPadre.Items.Remove(Tree.NodoPadre)
                    Tree.NodoPadre.NodoPadre.ActualizarSinEventos()
                End If
                Tree.Items.Add(Tree.NodoPadre)
                Tree.NodoPadre.Actualizar()
                Tree.SelectBindableSelectedValue()
            Else
                ' A hidden root is refreshed without events and its children are moved into the
                ' tree. Later SubNodosActualizados notifications repeat that move through
                ' OnRootNodeUpdated.
                Tree.NodoPadre.ActualizarSinEventos()
                Tree.ActualizarNodos()
                AddHandler Tree.NodoPadre.SubNodosActualizados, AddressOf Tree.OnRootNodeUpdated
            End If
            ' The tree accepts drops only when the root does; TreeViewDeRepresentacion links the
            ' root back to this control.
            Tree.AllowDrop = Tree.NodoPadre.AllowDrop
            Tree.NodoPadre.TreeViewDeRepresentacion = Tree
        End If

        ' The new root's NodeChanged is relayed as NodoPadreChangesNotified, and the old root's
        ' subscription is dropped.
        If TypeOf e.NewValue Is INodeNotifyChanges Then AddHandler CType(e.NewValue, INodeNotifyChanges).NodeChanged, AddressOf Tree.OnNodoPadreNotifyChanges
        If TypeOf e.OldValue Is INodeNotifyChanges Then RemoveHandler CType(e.OldValue, INodeNotifyChanges).NodeChanged, AddressOf Tree.OnNodoPadreNotifyChanges

        If e.OldValue IsNot Nothing Then TryCast(e.OldValue, Nodo).TreeViewDeRepresentacion = Nothing
        Tree.RaiseNodoPadreChanged()
    End Sub

    ''' <summary>
    ''' Shared callback for NodoPadreDinamico and AllowNullParameter. When the old and new values
    ''' are both sequences and TieneLoMismo reports them equal, the current root is kept; strings
    ''' count as sequences here. Any other change builds a new root.
    ''' </summary>
    Private Shared Sub NodoPadreDinamico_Cambiado(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim Tree = CType(obj, TreeViewExtendido)

        If TypeOf e.NewValue Is IEnumerable AndAlso TypeOf e.OldValue Is IEnumerable AndAlso
          CTYpe(e.NewValue, IEnumerable).TieneLoMismo(CType(e.OldValue, IEnumerable)) Then
            Tree.NodoPadre = Tree.NodoPadre
        Else
            Tree.CreateNewNodoPadreDinamico()
        End If

    End Sub

    ''' <summary>
    ''' Builds the root from TipoNodoDinamico. Argument types come from the values, with each
    ''' Nothing element typed as Object. Example: the array {5, "a"} yields Int32 and String, so a
    ''' constructor taking an Integer and a String is invoked with both. A Nothing parameter yields
    ''' no types, so the parameterless constructor is called.
    ''' </summary>
    Private Sub CreateNewNodoPadreDinamico()
        If TipoNodoDinamico Is Nothing Then
            NodoPadre = NodoPadre 'Fuerza que se vuelva a lanzar el evento
        ElseIf AllowNullParameter OrElse NodoPadreDinamico IsNot Nothing Then

            Dim miparametros As Object()
            If NodoPadreDinamico Is Nothing Then
                miparametros = Nothing
            ElseIf NodoPadreDinamico.GetType.IsArray Then
                miparametros = DirectCast(NodoPadreDinamico, Array).Cast(Of Object).ToArray
            Else
                miparametros = New Object() {NodoPadreDinamico}
            End If

            Dim tipos = miparametros.EmptyIfNull.Select(Function(o As Object) If(o Is Nothing, GetType(Object), o.GetType)).ToArray
            Dim constr = TipoNodoDinamico.GetConstructor(tipos)

            If constr IsNot Nothing Then
                NodoPadre = DirectCast(constr.Invoke(miparametros), Nodo)
            Else
                ' No public constructor fits these argument types; this flag chooses between
                ' emptying the tree and keeping the current root.
                If LimpiarConConstructorNulo Then
                    NodoPadre = Nothing
                Else
                    NodoPadre = NodoPadre
                End If
            End If
        Else
            ' Reached when the parameter is Nothing and AllowNullParameter is False; the root is
            ' kept.
            NodoPadre = NodoPadre
        End If
    End Sub

#End Region

#Region "PopUpMenu"

    ''' <summary>
    ''' Before the base handling runs, the context menu is switched to the root's PopUpMenu, or
    ''' cleared when there is no root; it is set only when it differs.
    ''' </summary>
    Protected Overrides Sub OnMouseRightButtonUp(e As MouseButtonEventArgs)
        If DevExpress.Xpf.Bars.BarManager.GetDXContextMenu(Me) IsNot NodoPadre?.PopUpMenu Then
            DevExpress.Xpf.Bars.BarManager.SetDXContextMenu(Me, NodoPadre?.PopUpMenu)
        End If
        MyBase.OnMouseRightButtonUp(e)
    End Sub

#End Region

    ''' <summary>
    ''' The commands exist before the template is applied, because OnApplyTemplate hands
    ''' DesmarcarNodosCommand to a button. The template is loaded from the component's theme
    ''' dictionary, keyed by this type.
    ''' </summary>
    Public Sub New()
        _FilterCommand = New Comando(Sub() FiltrarNodos())
        _ClearFilterCommand = New Comando(Sub() ClearFilter())
        DesmarcarNodosCommand = New Comando(Sub() DesmarcarNodos())

        Dim rd As New ResourceDictionary With {
            .Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/TreeViewExtendidoTemplate.xaml", UriKind.Absolute)}
        Template = rd(GetType(TreeViewExtendido))
    End Sub

    ''' <summary>
    ''' The template must contain PART_SearchBox as a TextBoxConBoton and PART_ButtonUnmarkNodes as
    ''' a Button, whose Command is set unconditionally.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()
        CuadroBusqueda = DirectCast(Template.FindName("PART_SearchBox", Me), TextBoxConBoton)
        CType(Template.FindName("PART_ButtonUnmarkNodes", Me), Button).Command = DesmarcarNodosCommand
    End Sub

    Public Event NodoPadreChangesNotified As EventHandler
    Private Sub OnNodoPadreNotifyChanges(sender As Object, e As EventArgs)
        RaiseEvent NodoPadreChangesNotified(Me, e)
    End Sub

#Region "ArrastrarSoltar"

    ''' <summary>
    ''' True while a drop is being forwarded to the root, so a drop reaching this handler again is
    ''' not forwarded twice.
    ''' </summary>
    Private RaisingDropOnChildren As Boolean

    ''' <summary>
    ''' Forwards the drop to the root. Afterwards, if the root is hidden and holds children, they
    ''' are moved into the tree.
    ''' </summary>
    Private Sub TryDrop(sender As Object, e As DragEventArgs) Handles Me.Drop
        If NodoPadre IsNot Nothing AndAlso Not RaisingDropOnChildren Then
            RaisingDropOnChildren = True
            NodoPadre.RaiseEvent(e)
            RaisingDropOnChildren = False
            If Not NodoPadre.MostrarComoPadre AndAlso NodoPadre.Items.Count > 0 Then ExtraerNodos()
        End If
    End Sub

    Private Sub TreeViewDragEnter(sender As Object, e As DragEventArgs) Handles Me.DragEnter
        If TypeOf DragDropHelper.DraggingObject Is Nodo Then Focus()
    End Sub

    ''' <summary>
    ''' Auto-scrolls during a drag using the first ScrollViewer: within 60 pixels of the top it
    ''' scrolls up by 20, and within 60 of the bottom down by 20. Example: with ActualHeight 400, a
    ''' pointer at Y 350 exceeds 340 and scrolls down.
    ''' </summary>
    Private Sub TreeViewDragOver(sender As Object, e As DragEventArgs) Handles Me.PreviewDragOver
        Dim VerticalScrollBar = Me.VisualTreeChilds(Of ScrollViewer).FirstOrDefault()
        If VerticalScrollBar IsNot Nothing Then
            Const scrollBoundary As Double = 60
            Const offset As Double = 20
            Dim mouse = e.GetPosition(Me)
            If mouse.Y < scrollBoundary Then
                ' Near the top of the TreeView
                VerticalScrollBar.ScrollToVerticalOffset(VerticalScrollBar.VerticalOffset - offset)
            ElseIf mouse.Y > Me.ActualHeight - scrollBoundary Then
                ' Near the bottom of the TreeView
                VerticalScrollBar.ScrollToVerticalOffset(VerticalScrollBar.VerticalOffset + offset)
            End If
        End If

    End Sub

#End Region

#Region "Métodos Públicos"

    ''' <summary>
    ''' Moves every root child into the tree. The items are copied to a list first because the loop
    ''' removes them from the collection being read. Each is removed before being added, since it
    ''' can have only one parent. Every item must be a Nodo, or the cast throws.
    ''' </summary>
    Private Sub ExtraerNodos()
        Dim nodosOrigen = NodoPadre.Items.Cast(Of Object).Select(Function(i) DirectCast(i, Nodo)).ToList
        For Each nodoHijo In nodosOrigen
            NodoPadre.Items.Remove(nodoHijo)
            Items.Add(nodoHijo)
        Next
    End Sub

    Private Sub OnRootNodeUpdated(sender As Object, e As EventArgs)
        ActualizarNodos()
    End Sub

    ''' <summary>
    ''' Records the sub nodes before clearing, so ExpandirNodosComoAnteriorMente can restore
    ''' expansion once the children are back. The bound selection is then reapplied to the new
    ''' items.
    ''' </summary>
    Private Sub ActualizarNodos()
        Dim expandedNodes = Me.SubNodos()
        Items.Clear()
        ExtraerNodos()
        Nodo.ExpandirNodosComoAnteriorMente(Me, expandedNodes)
        SelectBindableSelectedValue()
    End Sub

#End Region

#Region "Filtar Nodos"

    ''' <summary>
    ''' Wraps the search text in wildcards: "abc" filters on "*abc*".
    ''' </summary>
    Private Sub FiltrarNodos()
        Nodo.FiltrarElementos(Me, $"*{CuadroBusqueda.Text}*", AutoLoadChildrenOnSearch)
    End Sub

    Private Sub ClearFilter()
        CuadroBusqueda.Text = String.Empty
        FiltrarNodos()
    End Sub

    ''' <summary>
    ''' Ctrl+F toggles the search box and focuses it when shown; the key is marked handled either
    ''' way.
    ''' </summary>
    Protected Sub CatchOnKeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If (e.Key = Key.F AndAlso Device.IsControlKeyDown) Then
            MostrarCuadroBusqueda = Not MostrarCuadroBusqueda
            If MostrarCuadroBusqueda Then CuadroBusqueda.Focus()
            e.Handled = True
        End If
    End Sub

#End Region

#Region "Metodos Marcado"

    Private ReadOnly DesmarcarNodosCommand As Comando

    ''' <summary>
    ''' Bolds each matching node plus its ancestors and publishes them in NodosMarcados, replacing
    ''' earlier marks; with no matches it holds an empty list, not Nothing.
    ''' </summary>
    Public Sub MarcarNodos(predicate As Func(Of Nodo, Boolean))
        DesmarcarNodos()

        Dim list As New List(Of Nodo)
        For Each n In Me.TodosLosSubNodos(Of Nodo)(True)
            If predicate.Invoke(n) Then MarcarNodo(list, n)
        Next
        NodosMarcados = list
    End Sub

    ''' <summary>
    ''' Climbs NodoPadre links until the top or a node already listed. Example: a match C under B
    ''' under A adds C, B and A; a later match D under B adds D and stops at B.
    ''' </summary>
    Private Shared Sub MarcarNodo(list As IList, n As Nodo)
        n.FontWeight = FontWeights.Bold
        list.Add(n)

        If n.NodoPadre IsNot Nothing AndAlso Not list.Contains(n.NodoPadre) Then MarcarNodo(list, n.NodoPadre)
    End Sub

    ''' <summary>
    ''' Restores normal weight on each marked node and sets NodosMarcados to Nothing; does nothing
    ''' when there are no marks.
    ''' </summary>
    Private Sub DesmarcarNodos()
        If NodosMarcados IsNot Nothing Then
            For Each n In NodosMarcados
                n.FontWeight = FontWeights.Normal
            Next
            NodosMarcados = Nothing
        End If
    End Sub

#End Region

End Class
End Namespace
