' Abstract WPF tree-view item that builds its own header (a row of icons plus a text run, or an
' inline text box while editing) and loads its children on demand from the ObtenedorHijos
' delegate, turning each object into a child through ConstructorNodos. On Loaded, Inicialiazar
' either loads the children at once or adds a "?" placeholder that Nodo_Expanded later replaces
' through Actualizar. Actualizar remembers which sub-nodes were open, rebuilds Items with
' CargarHijos and then reopens the matching nodes by their Texto. VerificarAvisos can run on a
' worker thread and sends every UI change through Dispatcher.Invoke; warnings turn the node red
' and add a show-warnings command. Changing Comandos makes the cached DevExpress PopUpMenu rebuild
' the next time it is read, and the keyboard, edit mode, drag-drop and filtering handlers all act
' on this same header and item state.
Imports System.Net.Http.Headers
Imports Microsoft.Win32
Imports DevExpress.Xpf.Bars
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Controls.Primitives
Imports ValmeZo
Imports DorsaVel.Controls
Imports System.Windows.Media
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.Threading.Tasks
Imports System.Windows.Controls
Imports System.Windows.Documents
Imports Crono.Sql

Partial Public MustInherit Class Nodo
    Inherits TreeViewItem


    ''' <summary>
    ''' Loaded once for the whole class from a packaged XAML dictionary. UpdateHeader uses this
    ''' shared instance unless CurrentDomain.IsTesting is true.
    ''' </summary>
    Private Shared ReadOnly IconsPresenterStyle As Style = GetIconsPresenterStyle()
    Private Shared Function GetIconsPresenterStyle() As Style
        Dim direccion = New Uri("pack://application:,,,/DorsaVel;component/Themes/NodeIconsPresenterStyle.xaml", UriKind.Absolute)
        Dim resDict As New ResourceDictionary With {.Source = direccion}
        ' The style is looked up by its type key, ItemsControl. The dictionary indexer gives
        ' Nothing when no entry has that key.
        Return resDict(GetType(ItemsControl))
    End Function

    Protected Sub New()
        ' The constructor reads IsNodeReorganizable only here, so AllowDrop keeps the value it had
        ' when the node was created.
        AllowDrop = Me.IsNodeReorganizable()
        FontWeight = FontWeights.Normal
        Behaviors.AllowCopyText.SetAllowCopyText(Me, True)
    End Sub

    Private Sub Nodo_ContextMenuOpening(sender As Object, e As ContextMenuEventArgs) Handles Me.ContextMenuOpening
        ' GetParent stops at the nearest Nodo above the click. When the click lands inside a
        ' nested child node, that child is found instead of this node. The menu therefore opens
        ' only for clicks on this node's own header. In every other case the event is marked
        ' handled, and that suppresses the menu.
        If GetParent(e.OriginalSource, Me.GetType()) Is Me And ContextMenu IsNot Nothing Then
            ContextMenu.IsOpen = True
        Else
            e.Handled = True
        End If
    End Sub

    Friend Shared Function GetParent(source As Object, type As Type) As DependencyObject
        ' A Run is not a Visual, so the walk follows its logical Parent; Visuals go through
        ' VisualTreeHelper. Any other object ends the walk with Nothing. For example, a click on
        ' TextoRun goes Run, TextBlock, header StackPanel, and then up the visual parents until it
        ' reaches this Nodo.
        While source IsNot Nothing AndAlso Not TypeOf source Is Nodo
            If TypeOf source Is Run Then
                source = CType(source, Run).Parent
            ElseIf TypeOf source Is Visual Then
                source = VisualTreeHelper.GetParent(source)
            Else
                source = Nothing
            End If
        End While
        Return source
    End Function

    Private Sub Nodo_Loaded(sender As Object, e As EventArgs) Handles Me.Loaded
        ' Loaded can fire more than once in WPF. The Inicializado flag inside Inicialiazar keeps
        ' the setup from running again.
        Inicialiazar()
    End Sub

    Public Sub Inicialiazar()
        If Not Inicializado Then
            ' The flag is set before any work is done. A nested call that reaches Inicialiazar
            ' again, for example through Actualizar and then VerificarAvisos, returns at once.
            Inicializado = True
            UpdateHeader()
            ' Children load only when Items is empty, a provider exists, and this node is not the
            ' NodoPadre of the TreeViewExtendido that holds it. An expanded node loads now and
            ' reapplies any expansion state that ExpandirNodosComoAnteriorMente stored. A
            ' collapsed node gets the placeholder instead.
            If Items.Count = 0 AndAlso Not ImParentNodeOnTreeView() AndAlso ObtenedorHijos IsNot Nothing Then
                If IsExpanded Then
                    Actualizar()
                    If NodosPendientesDeAbrirAlInicializar IsNot Nothing AndAlso NodosPendientesDeAbrirAlInicializar.Count > 0 Then
                        ExpandirNodosComoAnteriorMente(Me, NodosPendientesDeAbrirAlInicializar)
                    End If
                Else
                    CargarNodoFicticio()
                End If
            End If
            ' DragDropHelper is Nothing until this point, so CanDoDragDrop(e) refuses any drag
            ' that starts before the node has loaded.
            DragDropHelper = New DragDropHelper(Me, AddressOf CanDoDragDrop)
            ' The early Return in VerificarAvisos for uninitialized nodes depends on this call:
            ' with AutoVerificarAvisos on, the warning check is left for this point.
            If AutoVerificarAvisos Then VerificarAvisos()
        End If
    End Sub

    ''' <summary>
    ''' True when the node is both held by a TreeViewExtendido and set as that tree's own NodoPadre.
    ''' </summary>
    Private Function ImParentNodeOnTreeView() As Boolean
        Return TypeOf PadreReal() Is TreeViewExtendido AndAlso CType(PadreReal(), TreeViewExtendido).NodoPadre Is Me
    End Function

    Protected Overridable Function CanDoDragDrop() As Boolean
        ' The Texto setter overwrites TextoDrop, so after any rename the dragged text is the
        ' node's text again.
        Return (Dropable AndAlso IsSelected) And Not String.IsNullOrEmpty(TextoDrop)
    End Function

#Region "DragDropHelper"

    Protected DragDropHelper As DragDropHelper

#End Region

#Region "ComandosGrupoSeleccionado"

    Public Property Comandos As IEnumerable(Of Comando)
        Get
            ' Each BarItem's Command is read through the Dispatcher, so the getter also works when
            ' VerificarAvisos runs on a thread-pool thread. The result is lazy, so every
            ' enumeration repeats the conversion. It is Nothing while PopupItems is Nothing.
            Return PopupItems?.Select(Function(bi) Dispatcher.Invoke(Function() ExtensionesDeObject_Sql.Cast(Of Comando)(bi.Command)))
        End Get
        Set(value As IEnumerable(Of Comando))
            ' The value passes through EmptyIfNull before the items are built. A new Comandos
            ' value makes the next check in TieneQueActualizarMenu rebuild the menu.
            PopupItems = DXFunctions.CreateBarItems(value.EmptyIfNull)
        End Set
    End Property

    Public Property PopupItems As IEnumerable(Of BarItem)
    ''' <summary>
    ''' Read by PopUpMenuForGroupSelected, which builds its menu from these commands only once.
    ''' </summary>
    Public Property ComandosGrupoSeleccionado As IEnumerable(Of Comando)

#End Region

#Region "ConstructorNodos"
    ''' <summary>
    ''' Turns each object from ObtenedorHijos into a child node. When it is Nothing, each object is
    ''' used as it is, and any object that is not a Nodo is shown as a NodoError.
    ''' </summary>
    Protected Property ConstructorNodos As Func(Of Object, Nodo)
#End Region

#Region "Obtenedor..."
    Public Sub VerificarAvisos()
        If ObtenedorAvisos IsNot Nothing Then
            If Not Inicializado Then
                ' Returns early when the node is not initialized yet and AutoVerificarAvisos is
                ' on, because Inicialiazar runs this check itself on Loaded. Otherwise the node is
                ' initialized first, on the UI thread.
                If AutoVerificarAvisos Then Return
                Dispatcher.Invoke(Sub() Inicialiazar())
            End If
            Dispatcher.Invoke(Sub()
                                  ' The brush goes back to Black only when warnings existed and
                                  ' the foreground is exactly the shared Brushes.Red instance. A
                                  ' foreground set to some other brush is left alone.
                                  If Avisos.Count > 0 AndAlso Foreground Is Brushes.Red Then Foreground = Brushes.Black
                              End Sub)

            Dim avs As IEnumerable(Of Aviso)
            Try
                ' A failing provider becomes one warning holding the exception message, so the
                ' node still turns red. The provider must return a sequence, not Nothing, because
                ' ToList sits outside the Try.
                avs = ObtenedorAvisos.Invoke(Nothing)
            Catch ex As Exception
                ' Example: a provider that throws "timeout" leaves one Aviso with that message, so
                ' TieneAvisos becomes true.
                avs = {New Aviso(ex.Message)}
            End Try
            ' A lazy provider is read here, on the calling thread, not inside the dispatcher call.
            Dim lista = avs.ToList()
            Dispatcher.Invoke(Sub()
                                  Avisos.Clear()
                                  Avisos.AddRange(lista)
                              End Sub)

            ' Removing the show-warnings command changes Comandos. That makes
            ' TieneQueActualizarMenu rebuild the menu, and the command is added again below only
            ' if warnings remain.
            If Comandos IsNot Nothing AndAlso Comandos.Contains(MostrarAvisosCommand) Then

                'Este código solo puede ser ejecutado,
                'en el proceso de actualización de menú
                'y para que se actualice es necesario que se "resetee"
                'el menú anterior.
                Dispatcher.Invoke(Sub()
                                      Comandos = Comandos.Where(Function(c) c IsNot MostrarAvisosCommand)
                                  End Sub)
            End If
        End If

        ' Union adds the command only when it is not already present, so repeated checks never
        ' duplicate it.
        If TieneAvisos Then Dispatcher.Invoke(Sub()
                                                  Foreground = Brushes.Red
                                                  If Comandos Is Nothing Then
                                                      Comandos = {MostrarAvisosCommand}
                                                  Else
                                                      Comandos = Comandos.Union({MostrarAvisosCommand})
                                                  End If
                                              End Sub)
        ' Dropping the cached menu makes the PopUpMenu getter rebuild it from the current
        ' PopupItems the next time it is read.
        Dispatcher.Invoke(Sub() _PopUpMenu = Nothing)
    End Sub

    Public Async Function VerificarAvisosAsync() As Task
        ' The whole check runs on a thread-pool thread. This is why every UI step in
        ' VerificarAvisos goes through Dispatcher.Invoke.
        Await Task.Run(AddressOf VerificarAvisos)
    End Function

    ''' <summary>
    ''' In this class, both this delegate and ObtenedorHijos are invoked with Nothing as the
    ''' argument.
    ''' </summary>
    Protected Property ObtenedorAvisos As Func(Of Object, IEnumerable(Of Aviso))

    Protected Property ObtenedorHijos As Func(Of Object, IEnumerable(Of Object))
    ''' <summary>
    ''' The "?" item makes the expander arrow appear without reading the children, and
    ''' PendienteCargarHijos lets Nodo_Expanded load them later. With AutoLeerHijos or AutoExpandir
    ''' set, the children load now instead. Actualizar(True) leaves the node expanded, so IsExpanded
    ''' is then set back to AutoExpandir.
    ''' </summary>
    Protected Sub CargarNodoFicticio()
        Items.Clear()
        IsExpanded = False
        If AutoLeerHijos Or AutoExpandir Then
            Actualizar()
            IsExpanded = AutoExpandir
        Else
            Items.Add(New TreeViewItem With {.Header = "?"})
            PendienteCargarHijos = True
        End If
    End Sub

#End Region

    Public Property AllowEdit As Boolean

#Region "Texto"
    Protected Property UpdateTextSource As Action(Of String)
    Public Property TextoDrop As String
    Public Property MostrarComoPadre As Boolean
    Public Property Dropable As Boolean = True
    ''' <summary>
    ''' The same Run is kept across header rebuilds and holds the displayed text. The setter puts a
    ''' leading space before the text as a gap after the icons.
    ''' </summary>
    Private ReadOnly TextoRun As New Run

    Private _IsInEditMode As Boolean

    Protected ReadOnly Property IsInEditMode As Boolean
        Get
            Return _IsInEditMode
        End Get
    End Property

    Private _PendienteCargarHijos As Boolean

    ''' <summary>
    ''' Indica si el nodo se tiene que actualizar (CargarHijos) cuando se vaya expandir
    ''' </summary>
    Public Property PendienteCargarHijos As Boolean
        Get
            Return _PendienteCargarHijos
        End Get
        Private Set(value As Boolean)
            _PendienteCargarHijos = value
        End Set
    End Property

    Private _Inicializado As Boolean

    Public Property Inicializado As Boolean
        Get
            Return _Inicializado
        End Get
        Private Set(value As Boolean)
            _Inicializado = value
        End Set
    End Property
#End Region

#Region "Icono"
    ''' <summary>
    ''' The GifImage controls are reused when the icons change. IconsPresenter shows this collection
    ''' through its ItemsSource.
    ''' </summary>
    Private ReadOnly ImagesCollection As New ObservableCollection(Of GifImage)
    Private ReadOnly IconsPresenter As New ItemsControl With {.Focusable = False}

    ''' <summary>
    ''' The first icon gets no margin, and each following icon gets a 3-pixel left gap.
    ''' </summary>
    Private Shared ImageMarginZero = New Thickness(0)
    Private Shared ImageMarginBetween = New Thickness(3, 0, 0, 0)

    Public Property Icono As ImageSource
        Get
            ' Gives the first icon, or Nothing when there are none. The setter replaces the whole
            ' list with a single entry.
            Return Icons.FirstOrDefault
        End Get
        Protected Set(value As ImageSource)
            Icons = {value}
        End Set
    End Property

    Public Property Icons As IEnumerable(Of ImageSource)
        Get
            Return ImagesCollection.Select(Function(image) image.GifSource)
        End Get
        Set(value As IEnumerable(Of ImageSource))
            ' Setting Nothing only detaches the presenter, so the getter keeps returning the old
            ' sources until UpdateHeader attaches ImagesCollection again. Otherwise existing
            ' images are reused. Example: with three images and a new value of two, the first two
            ' get the new sources and the third is removed.
            If value Is Nothing Then
                IconsPresenter.ItemsSource = Nothing
            Else
                For i As Integer = 0 To value.Count - 1
                    Dim actualImage As GifImage
                    If i < ImagesCollection.Count Then
                        actualImage = ImagesCollection(i)
                    Else
                        actualImage = New GifImage With {.AutoStart = True, .Width = 16}
                        ImagesCollection.Add(actualImage)
                    End If
                    actualImage.GifSource = value.ElementAt(i)
                    actualImage.Margin = If(i = 0, ImageMarginZero, ImageMarginBetween)
                Next
                While value.Count < ImagesCollection.Count
                    ImagesCollection.RemoveAt(ImagesCollection.Count - 1)
                End While
            End If
        End Set
    End Property

#End Region

    Public Property Texto As String

        Get
            ' Trim removes the space added by the setter, and also any spaces the caller put at
            ' either end.
            Return TextoRun.Text.Trim()
        End Get
        Protected Set(value As String)
            ' TextoDrop is reset on every change, which replaces any custom drop text set before.
            TextoRun.Text = " " & value
            TextoDrop = Texto

            'Si está en modo de edición hay que pasar el cambio al control de texto
            If UpdateTextSource IsNot Nothing AndAlso IsInEditMode Then UpdateTextSource.Invoke(value)

            ' The change is passed up the NodoPadre chain so the root can react.
            NotifyNodeChanged()
        End Set
    End Property

#Region "Edición"

    ''' <summary>
    ''' An existing Header is cast to StackPanel and cleared, so Header must already be a StackPanel
    ''' or Nothing. The editor is added last, and EndEditMode relies on finding it as the last
    ''' child.
    ''' </summary>
    Public Sub UpdateHeader()
        Dim contenedor As StackPanel
        If Header Is Nothing Then
            contenedor = New StackPanel
        Else
            contenedor = CType(Header, StackPanel)
            contenedor.Children.Clear()
        End If
        If CurrentDomain.IsTesting Then
            IconsPresenter.Style = GetIconsPresenterStyle()
        Else
            IconsPresenter.Style = IconsPresenterStyle
        End If
        IconsPresenter.ItemsSource = ImagesCollection
        contenedor.Orientation = Orientation.Horizontal
        contenedor.Children.Add(IconsPresenter)
        If _IsInEditMode Then
            ' The text box starts with the trimmed Texto. Losing focus commits the edit through
            ' OnTextEditLostFocus.
            Dim editor As New TextBox With {.Text = Texto}
            AddHandler editor.LostFocus, AddressOf OnTextEditLostFocus
            contenedor.Children.Add(editor)
            editor.Focus()
        Else
            contenedor.Children.Add(New TextBlock(TextoRun))
        End If
        Header = contenedor
    End Sub

    Private Sub OnTextEditLostFocus(sender As Object, e As RoutedEventArgs)
        EndEditMode(True)
    End Sub

    Private Sub StartEditMode()
        If Not _IsInEditMode Then
            ' The hook runs before the flag is set, so an override still sees the node in display
            ' mode.
            OnEditModeBeforeStart()
            _IsInEditMode = True
            UpdateHeader()
        End If
    End Sub

    Private Sub EndEditMode(acceptChanges As Boolean)
        If _IsInEditMode Then
            Dim contenedor As StackPanel = CType(Header, StackPanel)
            ' The cast relies on UpdateHeader having added the TextBox as the last child. The
            ' LostFocus handler is removed before Focus() below; otherwise moving focus back to
            ' the node would call EndEditMode(True) again.
            Dim editor As TextBox = CType(contenedor.Children(contenedor.Children.Count - 1), TextBox)
            RemoveHandler editor.LostFocus, AddressOf OnTextEditLostFocus
            ' The value goes through the Texto setter while the flag is still true, so
            ' UpdateTextSource, TextoDrop and NotifyNodeChanged all run.
            If acceptChanges Then Texto = editor.Text
        End If
        ' These steps run even when the node is not in edit mode: it refocuses, rebuilds the
        ' header and calls OnEditModeFinished.
        Focus()
        _IsInEditMode = False
        UpdateHeader()
        OnEditModeFinished(acceptChanges)
    End Sub

    Protected Overridable Sub OnEditModeBeforeStart()
    End Sub

    Protected Overridable Sub OnEditModeFinished(changesAccepted As Boolean)
    End Sub

#End Region

#Region "PopUpMenus"

    ''' <summary>
    ''' Graba el último resultado de Me.Comandos
    ''' </summary>
    ''' <remarks></remarks>
    Private _LastCommands As IEnumerable(Of Comando)

    ''' <summary>
    ''' Se encarga de contemplar que la actualización del menú pueda ser
    ''' más costosa y almacena la última copia obtenida de Comandos
    ''' para según la disponibilidad del menú actualizarlo o no
    ''' nada más abrirse.
    ''' Por si se alguna vez el menú cambia en vivo y se implementa y actualización
    ''' del menú que no esté abierto en la pantalla el valor debería de pasar
    ''' a ser true siempre
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property PopUpMenu As PopupMenu
        Get
            ' The Comandos snapshot is materialized with ToList, so later comparisons in
            ' TieneQueActualizarMenu use a fixed copy.
            If TieneQueActualizarMenu() Then
                _LastCommands = Comandos.EmptyIfNull.ToList
                _PopUpMenu = DXFunctions.CrearPopUpMenu(PopupItems)
            End If
            Return _PopUpMenu
        End Get
    End Property

    Private _PopUpMenu As PopupMenu

    Private Sub Nodo_PreviewMoseRightButtonDown(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) _
        Handles Me.MouseRightButtonDown
        ' The menu is reassigned when it is stale, or when another menu is set, such as the
        ' group-selection menu. Handling the event keeps the default right-button processing from
        ' running.
        If TieneQueActualizarMenu() OrElse BarManager.GetDXContextMenu(Me) IsNot PopUpMenu Then _
            BarManager.SetDXContextMenu(Me, PopUpMenu)
        e.Handled = True
    End Sub

    Private Function TieneQueActualizarMenu() As Boolean
        ' A menu is rebuilt when none is cached, or when TieneLoMismo reports that Comandos
        ' differs from the last snapshot.
        Return _PopUpMenu Is Nothing OrElse Not Comandos.TieneLoMismo(_LastCommands)
    End Function

    Private WithEvents _PopUpMenuForGroupSelected As PopupMenu

    Public ReadOnly Property PopUpMenuForGroupSelected As PopupMenu
        Get
            ' The menu is built once. Later changes to ComandosGrupoSeleccionado do not rebuild
            ' it.
            If _PopUpMenuForGroupSelected Is Nothing AndAlso ComandosGrupoSeleccionado IsNot Nothing Then
                _PopUpMenuForGroupSelected = DXFunctions.CrearPopUpMenu(ComandosGrupoSeleccionado)
            End If
            Return _PopUpMenuForGroupSelected
        End Get
    End Property

    Private Sub Nodo_PreviewMouseRightButtonUp(sender As Object, e As MouseButtonEventArgs) Handles Me.PreviewMouseRightButtonUp
        ' Runs on button-up, after the button-down handler set the node's own menu. It swaps in
        ' the group menu while the selection is shared.
        If Me.EstaCompartiendoSeleccion() AndAlso PopUpMenuForGroupSelected IsNot Nothing Then _
            BarManager.SetDXContextMenu(Me, PopUpMenuForGroupSelected)
    End Sub

    Private Sub PopUpMenuForGroupSelected_Closed() Handles _PopUpMenuForGroupSelected.Closed
        ' Once the group menu closes, the node's own menu is restored for the next right-click.
        BarManager.SetDXContextMenu(Me, PopUpMenu)
    End Sub

#End Region

    Private Sub Nodo_Expanded(sender As Object, e As RoutedEventArgs) Handles Me.Expanded
        ' The first expansion replaces the "?" placeholder. Actualizar also raises
        ' SubNodosActualizados.
        If PendienteCargarHijos Then Actualizar()
    End Sub

#Region "BindingToObservableCollection"

    ''' <summary>
    ''' Because the field is WithEvents, each assignment in CargarHijos unsubscribes the old
    ''' collection and subscribes the new one.
    ''' </summary>
    Private WithEvents ObservableCollection As INotifyCollectionChanged

    ''' <summary>
    ''' Indica si los hijos del nodo son un reflejo de una collección que implementa INotifyCollectionChanged
    ''' </summary>
    ''' <value></value>
    ''' <returns>Devuelve true si la función ObtenedorHijos devuelve una colección que implemente
    ''' INotifyCollectionChanged
    ''' </returns>
    ''' <remarks></remarks>
    Protected Friend ReadOnly Property IsLinkedToObserbableCollection As Boolean
        Get
            Return ObservableCollection IsNot Nothing
        End Get
    End Property

    Public Event SubNodosActualizados As EventHandler

#End Region

#Region "ActualizarHijos"

    Protected ReadOnly ActualizarCommand As New Comando(ValmeZo.Language.Literals.Update, Sub() Actualizar(), Nothing)

    Private Sub Actualizar(conEvento As Boolean)
        If ObtenedorHijos IsNot Nothing Then
            ' The busy cursor is set back to Arrow afterwards, not to whatever cursor the window
            ' had before.
            Dim w = VisualTreeAncestor(Of Window)()
            If w IsNot Nothing Then w.Cursor = Cursors.AppStarting
            Dim wasExpanded As Boolean = IsExpanded
            Try

                ' The current sub-nodes are captured before CargarHijos clears Items, so their
                ' expansion can be copied onto the new nodes.
                Dim nodosAbiertos As IEnumerable(Of Nodo) = SubNodos()
                CargarHijos()
                IsExpanded = wasExpanded
                If wasExpanded Then ExpandirNodosComoAnteriorMente(Me, nodosAbiertos)

            Catch ex As Exception
                ' A failure in the provider or in ConstructorNodos is shown as a NodoError child
                ' instead of being thrown. The cursor and the flag below are still reset.
                AddNodoError(ex)
            End Try

            If conEvento Then
                RaiseEvent SubNodosActualizados(Me, EventArgs.Empty)
                ' With the event, the node is always left expanded, whatever it was before.
                IsExpanded = True
            End If

            If w IsNot Nothing Then w.Cursor = Cursors.Arrow
            ' The flag is cleared even after a failure, so expanding again will not reload the
            ' node. Only an explicit Actualizar does that.
            PendienteCargarHijos = False
        End If
        ' This check runs even when there is no child provider.
        If AutoVerificarAvisos Then VerificarAvisos()
    End Sub

    Public Overridable Sub Actualizar()
        Actualizar(True)
    End Sub

    Public Sub ActualizarSinEventos()
        Actualizar(False)
    End Sub

#End Region

    Public Sub CargarHijo(n As Nodo)
        ' Unlike AddNodo, this adds the node before setting NodoPadre and skips the warning check.
        Items.Add(n)
        n.NodoPadre = Me
    End Sub

    Protected Sub AddNodoError(ex As Exception)
        Items.Add(New NodoError(ex))
    End Sub

    Public Property NodoPadre As Nodo

    Public Sub CargarHijos()

        Items.Clear()

        ' When the provider returns Nothing, the node stays empty and ObservableCollection keeps
        ' its previous value.
        Dim hijos As IEnumerable(Of Object) = ObtenedorHijos(Nothing)
        If hijos IsNot Nothing Then
            ' The collection is detected by its runtime type. Any collection that raises change
            ' events will trigger a full Actualizar on every change.
            ObservableCollection = If(GetType(INotifyCollectionChanged).IsAssignableFrom(hijos.GetType), hijos, Nothing)
            For Each hijo In hijos
                Dim n As Object
                If ConstructorNodos Is Nothing Then
                    n = hijo
                Else
                    n = ConstructorNodos(hijo)
                End If
                ' Example: with ConstructorNodos Nothing and a provider of plain data objects,
                ' each object becomes a NodoError showing its type name.
                If TypeOf n Is Nodo = False Then n = New NodoError(n.GetType.ToString)
                AddNodo(n)
            Next
        End If
    End Sub

    Public Sub RemoveNode()
        ' Uses the logical Parent only. EliminarNodo goes through PadreReal instead.
        Dim contenedor = TryCast(Parent, ItemsControl)
        If contenedor IsNot Nothing Then contenedor.Items.Remove(Me)
    End Sub

    Public Sub AddNodo(nodoHijo As Nodo)
        nodoHijo.NodoPadre = Me
        ' A fresh child is not initialized yet. With AutoVerificarAvisos on, this call returns
        ' early, and the real check runs when the child loads.
        If nodoHijo.AutoVerificarAvisos Then nodoHijo.VerificarAvisos()
        Items.Add(nodoHijo)
    End Sub

#Region "Avisos"

    Private _AutoVerificarAvisos As Boolean = True

    Protected Property AutoVerificarAvisos As Boolean
        Get
            Return _AutoVerificarAvisos
        End Get
        Set(value As Boolean)
            _AutoVerificarAvisos = value
        End Set
    End Property

    ''' <summary>
    ''' VerificarAvisos replaces this list. AddAviso appends to it without changing the colour or
    ''' the menu.
    ''' </summary>
    Private ReadOnly Avisos As New List(Of Aviso)

    Public ReadOnly Property TieneAvisos As Boolean
        Get
            Return Avisos.Count > 0
        End Get
    End Property

    Protected Sub AddAviso(msg As String)
        Avisos.Add(New Aviso(msg))
    End Sub


    Private ReadOnly MostrarAvisosCommand As New Comando(ValmeZo.Language.Literals.ShowWarnings, Sub() MostrarAvisos(), Nothing)

    Public Sub MostrarAvisos()
        ' Each Aviso is converted to text and joined with CRLF into a single message.
        Box(String.Join(vbCrLf, Avisos))
    End Sub

#End Region

    ''' <summary>
    ''' Devuelve la jerarquia de nodos padre hasta el más alto
    ''' El nodo más alto será el último de la jerarquia
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function NodosAscendientes() As IEnumerable(Of Nodo)
        ' Recursive. Example: for C under B under A, C gives {B, A}, so the top node comes last.
        If NodoPadre Is Nothing Then Return {}
        Return {NodoPadre}.Concat(NodoPadre.NodosAscendientes)
    End Function

#Region "Expandir/contraer"

    Public Shared Sub ExpandirNodosComoAnteriorMente(itemsControl As ItemsControl, nodos As IEnumerable(Of Nodo))
        ' Old nodes are matched to new ones by equal Texto, taking the first match. Nodes with
        ' duplicate texts all follow the first one, and a renamed node loses its state.
        Dim currentNodes = itemsControl.SubNodos
        For Each nodoAnterior In nodos.ToList
            Dim currentNode = currentNodes.FirstOrDefault(Function(n) n.Texto.Equals(nodoAnterior.Texto))
            If currentNode IsNot Nothing Then
                currentNode.IsExpanded = nodoAnterior.IsExpanded
                ' An old node that was collapsed turns off AutoExpandir on its replacement, so a
                ' later placeholder load does not reopen it.
                If Not nodoAnterior.IsExpanded AndAlso currentNode.AutoExpandir Then currentNode.AutoExpandir = False
                Dim newSubNodes As List(Of Nodo) = nodoAnterior.SubNodos.ToList
                ' An initialized node is handled recursively now. An uninitialized one stores the
                ' list, and Inicialiazar applies it once that node loads expanded.
                If currentNode.Inicializado Then
                    ExpandirNodosComoAnteriorMente(currentNode, newSubNodes)
                Else
                    currentNode.NodosPendientesDeAbrirAlInicializar = newSubNodes
                End If
            End If
        Next
    End Sub

    Private NodosPendientesDeAbrirAlInicializar As IEnumerable(Of Nodo)

    Public Property AutoLeerHijos As Boolean
    Public Property AutoExpandir As Boolean
    Protected ReadOnly ExpandAllCommand As New Comando(ValmeZo.Language.Literals.ExpandAll, Sub() ExpandAll(), Nothing)
    Protected ReadOnly CollapseAllCommand As New Comando(ValmeZo.Language.Literals.CollapseAll, Sub() CollapseAll(), Nothing)
    Protected ReadOnly CollapseChildrenCommand As New Comando(ValmeZo.Language.Literals.CollapseChildren, Sub() Me.CollapseChildren(), Nothing)

#End Region

#Region "Mover Nodo"

    ''' <summary>
    ''' Any add, remove, move or reset in the bound collection rebuilds all the children.
    ''' </summary>
    Private Sub ObservableCollection_CollectionChanged(sender As Object, e As NotifyCollectionChangedEventArgs) Handles ObservableCollection.CollectionChanged
        Actualizar()
    End Sub

    Protected Function PadreReal() As ItemsControl
        ' A parent counts only if its Items actually contains this node. A detached node gets
        ' Nothing.
        If TypeOf Parent Is ItemsControl AndAlso CType(Parent, ItemsControl).Items.Contains(Me) Then Return Parent
        If NodoPadre IsNot Nothing AndAlso NodoPadre.Items.Contains(Me) Then Return NodoPadre
        Return Nothing
    End Function

    Public Sub EliminarNodo()
        Dim padre As ItemsControl = PadreReal()
        If padre IsNot Nothing Then
            Dim index As Integer = padre.Items.IndexOf(Me)
            padre.Items.Remove(Me)
        End If
    End Sub


    Private Function ContentElement() As ItemsControl
        ' Items go to the representing tree unless MostrarComoPadre is set.
        If TreeViewDeRepresentacion IsNot Nothing AndAlso Not MostrarComoPadre Then Return TreeViewDeRepresentacion
        Return Me
    End Function

    Private Function GetNodeToInsert(o As Object) As Nodo
        Dim n As Nodo
        If TypeOf o Is Nodo Then
            n = CType(o, Nodo)
        Else
            ' An object that is not a Nodo needs ConstructorNodos. NodoPadre is set to this node
            ' even when the child is placed in TreeViewDeRepresentacion.
            n = ConstructorNodos(o)
        End If
        n.NodoPadre = Me
        Return n
    End Function

    Protected Friend Sub AddItem(o As Object)
        ContentElement().Items.Add(GetNodeToInsert(o))
    End Sub

    Protected Friend Sub InsertItem(nodoPosicion As Nodo, o As Object)
        ' The item is inserted just after nodoPosicion. If nodoPosicion is not found, IndexOf
        ' gives -1, so the new item goes to index 0.
        ContentElement().Items.Insert(ContentElement().Items.IndexOf(nodoPosicion) + 1, GetNodeToInsert(o))
    End Sub


    Protected Sub RenombrarNodo()
        ' Reloads the parent's children so the renamed node is rebuilt in place.
        If PadreReal() Is Nothing = False Then NodoPadre.Actualizar()
    End Sub

#End Region

    Private Sub Nodo_MouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles Me.PreviewMouseDoubleClick
        ' Only a selected node runs its double-click command and stops the event.
        If ComandoDobleClick IsNot Nothing And IsSelected Then
            ComandoDobleClick.Execute()
            e.Handled = True
        End If
    End Sub

    Protected ComandoDobleClick As Comando
    Protected ComandoSup As Comando

    Private EstaPulsandoEnterEnElNodo As Boolean


    Private Sub Nodo_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.PreviewKeyDown
        ' The flag is set on key press so that KeyUp acts only on an Enter press that started on
        ' this node.
        If EstaPulsandoEnterEnElNodo = False AndAlso e.Key = Key.Enter Then EstaPulsandoEnterEnElNodo = True

        'Esta opción solo es para escritorio
        'Cuando se está editando en pulsar el intro no se tiene que propagar 
        'al nodo padre
        If _IsInEditMode AndAlso {Key.Enter, Key.Escape}.Contains(e.Key) Then
            e.Handled = True
        End If
    End Sub

    Private Sub Nodo_KeyUp(sender As Object, e As KeyEventArgs) Handles Me.KeyUp
        If e.Key = Key.F2 AndAlso AllowEdit Then
            StartEditMode()
            e.Handled = True
        Else
            If _IsInEditMode Then
                If e.Key = Key.Escape Then
                    EndEditMode(False)
                ElseIf e.Key = Key.Enter Then
                    EndEditMode(True)
                End If
                e.Handled = True
            Else
                If e.Key = Key.Enter Then
                    If EstaPulsandoEnterEnElNodo Then
                        EstaPulsandoEnterEnElNodo = False
                        If ComandoDobleClick IsNot Nothing Then
                            ComandoDobleClick.Execute()
                        Else
                            ' The "?" placeholder counts as an item, so an unloaded node can be
                            ' toggled open.
                            If Items.Count > 0 Then IsExpanded = Not IsExpanded
                        End If
                    End If
                    e.Handled = True
                ElseIf e.Key = Key.Delete AndAlso ComandoSup IsNot Nothing Then
                    ComandoSup.Execute()
                    e.Handled = True
                End If
            End If

        End If

    End Sub

    Protected Overrides Sub OnToolTipOpening(e As ToolTipEventArgs)
        ' The tooltip is suppressed while the mouse is over any of SubNodos, so only the inner
        ' node under the mouse shows its own tooltip.
        e.Handled = SubNodos.Any(Function(n) n.IsMouseOver)
        If e.Handled = False Then MyBase.OnToolTipOpening(e)
    End Sub

#Region "Reubicar nodo"

    Protected Overrides Sub OnDrop(e As DragEventArgs)
        If Me.IsNodeReorganizable() Then
            NodeReorganizableOnDrop(e)
        Else
            MyBase.OnDrop(e)
        End If
    End Sub

    Protected Overridable Sub NodoPreviewMouseMove(sender As Object, e As MouseEventArgs) Handles Me.PreviewMouseMove
        If Me.IsNodeReorganizable() Then
            PerformNodeDragDrop(e)
        Else
            PerformTextDragDrop(e)
        End If
    End Sub

    Private Shared Function DragginObjectIsNodeReorganizable() As Boolean
        Return TypeOf DragDropHelper.DraggingObject Is Nodo AndAlso CType(DragDropHelper.DraggingObject, Nodo).IsNodeReorganizable
    End Function

    Protected Overridable Sub NodoPreviewDragEnter(sender As Object, e As DragEventArgs) Handles Me.PreviewDragEnter
        If Me.IsNodeReorganizable AndAlso DragginObjectIsNodeReorganizable() Then
            IsSelected = True
            ' The event is handled only when the dragged node cannot become a child here and this
            ' node has no items.
            e.Handled = Not NodeReorganizableAllowChildrenOf(DragDropHelper.DraggingObject) AndAlso Items.Count = 0
        End If
    End Sub

    Protected Overridable Sub NodoPreviewDragLeave(sender As Object, e As DragEventArgs) Handles Me.PreviewDragLeave
        If Me.IsNodeReorganizable AndAlso DragginObjectIsNodeReorganizable() AndAlso IsSelected Then
            IsSelected = False
        End If
    End Sub

    Protected Function CanDoDragDrop(e As MouseEventArgs)
        ' Returns false until Inicialiazar has created DragDropHelper.
        Return DragDropHelper IsNot Nothing AndAlso DragDropHelper.CanDoDragDrop(e)
    End Function

    Protected Sub PerformTextDragDrop(e As MouseEventArgs)
        If CanDoDragDrop(e) Then
            If Me.EstaCompartiendoSeleccion Then
                ' With a shared selection, the drop text is every selected node's TextoDrop joined
                ' with CRLF.
                Dim textos As IEnumerable(Of String) = TreeView().SelectedItems(Of Nodo).Select(Function(n) n.TextoDrop)
                DragDropHelper.DoDragDrop(DataFormats.Text, String.Join(vbCrLf, textos))
            Else
                DragDropHelper.DoDragDrop(DataFormats.Text, TextoDrop)
            End If
        End If
    End Sub

    Protected Sub PerformNodeDragDrop(e As MouseEventArgs)
        If CanDoDragDrop(e) Then
            If Me.EstaCompartiendoSeleccion Then
                Dim nodosSeleccionados As List(Of Nodo) = TreeView().SelectedItems(Of Nodo)().ToList
                DragDropHelper.DoMultiDragDrop(DataFormats.Text, String.Join(vbCrLf,
                                                                             nodosSeleccionados.Select(Function(n) n.TextoDrop)), Me.GetType(),
                                               Me, nodosSeleccionados)
            Else
                ' Passes the node type and the node itself along with the text, so a reorganizable
                ' target can recognize the dragged node.
                DragDropHelper.DoDragDrop(DataFormats.Text, TextoDrop, Me.GetType(), Me)
            End If
        End If
    End Sub

#End Region

#Region "Filtrar"

    Public Shared Sub FiltrarElementos(ByVal elementos As ItemsControl, pattern As String, autoLoadChildren As Boolean)
        Dim foundNodes As List(Of Nodo) = _
            elementos.FindNodes(Of Nodo)(
                Function(n)
                    ' Matching uses the trimmed Texto against the wildcard pattern.
                    ' autoLoadChildren is passed on to FindNodes.
                    Return n.Texto.MatchWildCards(pattern)
                End Function, autoLoadChildren).ToList

        For Each n In elementos.TodosLosSubNodos(Of Nodo)(False)
            ' A node stays visible when it matches or contains a match. Example: if only B
            ' matches, its ancestor A stays visible, but any non-matching child of B and any
            ' non-matching sibling of B are collapsed.
            If Not foundNodes.Contains(n) AndAlso Not n.TodosLosSubNodos(Of Nodo)(False).Any(Function(nod) foundNodes.Contains(nod)) _
                Then
                n.Visibility = System.Windows.Visibility.Collapsed
            Else
                n.Visibility = System.Windows.Visibility.Visible
            End If
        Next
    End Sub

#End Region

#Region "Carga diferida"

    Public Sub LoadIfNeeded(expand As Boolean)
        If Not Inicializado Then Inicialiazar()
        ' Only a node that still has the placeholder and a pending load is reloaded, without the
        ' event, and then set to the requested expansion.
        If HasItems AndAlso PendienteCargarHijos Then
            Actualizar(False)
            IsExpanded = expand
        End If
    End Sub

    Public Sub ExpandParents()
        ' Follows NodoPadre links, not visual parents.
        If NodoPadre IsNot Nothing Then
            NodoPadre.IsExpanded = True
            NodoPadre.ExpandParents()
        End If
    End Sub

    Public Sub ExpandAll()
        ' ExpandChildren is called on the container that holds this node, not on the node itself.
        Dim contenedor = {PadreReal(), TreeViewDeRepresentacion}.FirstNotNull
        If contenedor IsNot Nothing Then
            contenedor.ExpandChildren()
        End If
    End Sub

    Public Sub CollapseAll()
        Dim contenedor = {PadreReal(), TreeViewDeRepresentacion}.FirstNotNull
        If contenedor IsNot Nothing Then contenedor.CollapseChildren()
    End Sub

    Public Sub BringIntoView()
        Dim tree = {TreeViewDeRepresentacion, TreeView()}.FirstNotNull
        If tree IsNot Nothing Then
            Dim vst = tree.VisualTreeDescendants(Of VirtualizingStackPanel)().FirstOrDefault
            If vst IsNot Nothing Then
                ' The node's top, measured relative to the first VirtualizingStackPanel, becomes
                ' the vertical scroll offset.
                Dim posicion = TranslatePoint(New Point(0, 0), vst)
                vst.ScrollOwner.ScrollToVerticalOffset(posicion.Y)
            End If
        End If
    End Sub

    Public Shared Function ContieneSubnodosVisibles(nodo As Nodo) As Boolean
        If nodo.HasItems Then
            For Each n As Nodo In nodo.Items
                ' Stops at the first child whose Visibility is Visible. FiltrarElementos sets
                ' hidden children to Collapsed.
                If n.Visibility = Visibility.Visible Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

#End Region

#Region "DatosRepresentacion"

    Protected Function TreeViewExtendido() As TreeViewExtendido
        ' The representing tree is preferred over the nearest visual ancestor.
        Return If(TreeViewDeRepresentacion, VisualTreeAncestor(Of TreeViewExtendido))
    End Function

    Protected Friend Function TreeView() As TreeView
        Return If(TreeViewDeRepresentacion, VisualTreeAncestor(Of TreeView)())
    End Function

    Protected Friend Function ImDescendantOf(n As Nodo) As Boolean
        ' Searches every visual descendant of n for this node.
        Return n.VisualTreeDescendants(Of Nodo).Contains(Me)
    End Function


    ''' <summary>
    ''' Cuando un Nodo se usa en diferentes contextos puede informar a otros controles de su propia visualización
    ''' </summary>
    ''' <remarks></remarks>
    Friend Property TreeViewDeRepresentacion As TreeViewExtendido

#End Region

    Public Overrides Function ToString() As String
        ' The base TreeViewItem text is followed by the trimmed Texto.
        Return MyBase.ToString & Texto
    End Function

    Public Sub NotifyNodeChanged()
        ' Passes up the NodoPadre chain while nodes are loaded. An unloaded top node still gets
        ' through when it has no NodoPadre, no MostrarComoPadre, and a TreeViewExtendido
        ' representing it.
        If IsLoaded OrElse (NodoPadre Is Nothing AndAlso MostrarComoPadre = False AndAlso TypeOf TreeViewDeRepresentacion Is TreeViewExtendido) _
            Then
            If NodoPadre IsNot Nothing Then
                NodoPadre.NotifyNodeChanged()
            Else
                'Quiere decir que se ha perdido la ventana o se ha quedado fuera
                'del TreeViewExtendido, con lo que hay que volver a actualizar
                If TypeOf Me Is INodeNotifyChanges Then DirectCast(Me, INodeNotifyChanges).RaiseNodeChanged()
            End If
        End If
    End Sub

    Protected Sub AddComando(c As Comando)
        ' Concat appends even when c is already present, unlike the Union in VerificarAvisos.
        ' Setting Comandos rebuilds PopupItems.
        If Comandos Is Nothing Then Comandos = {c} Else Comandos = Comandos.Concat({c})
    End Sub

End Class
