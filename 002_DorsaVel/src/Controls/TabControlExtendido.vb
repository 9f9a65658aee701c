' A DevExpress tab control that adds an add button driven by a command, a header position setting
' and drag-and-drop reordering of tabs. ShowAddButton and HeadersLocation are copied into the
' current View whenever either value changes and again whenever View itself changes, so a view
' assigned later still gets both settings. Reordering starts in PreviewMouseMove, which begins a
' drag carrying the DXTabItem. Drop then moves that tab either in Items or in a bound IList and
' raises TabItemMovidoEvent. The background template is loaded once by the shared constructor and
' assigned to each instance.
Imports System.Collections.Specialized
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports DevExpress.Xpf.Core

Namespace Controls

    Public Class TabControlExtendido
        Inherits DXTabControl


#Region "Dependency Properties"

        Public Shared ReadOnly ShowAddButtonProperty As DependencyProperty = DependencyProperty.Register(NameOf(ShowAddButton), GetType(Boolean), GetType(TabControlExtendido), New FrameworkPropertyMetadata(AddressOf ShowAddButton_Changed))

        Public Shared ReadOnly AddCommandProperty As DependencyProperty = DependencyProperty.Register(NameOf(AddCommand), GetType(ICommand), GetType(TabControlExtendido), New FrameworkPropertyMetadata(Comando.ComandoDeshabilitado))


        Private Shared ReadOnly ResourceBackgroundTemplate As DataTemplate

        ''' <summary>
        ''' Defaults to HeaderLocation.Top; the callback forwards every change to the View.
        ''' </summary>
        Public Shared ReadOnly HeadersLocationProperty As DependencyProperty = DependencyProperty.Register(NameOf(HeadersLocation), GetType(HeaderLocation), GetType(TabControlExtendido), New FrameworkPropertyMetadata(HeaderLocation.Top, AddressOf HeadersLocation_Changed))


        Shared Sub New()
            ' The pack URI resolves the dictionary inside the DorsaVel assembly. Because this runs
            ' once per type, every instance receives the same template object.
            Dim uri = New Uri("pack://application:,,,/DorsaVel;component/Themes/TabControlStyles.xaml", UriKind.Absolute)
            Dim dictionary As New ResourceDictionary() With {
                .Source = uri
            }

            ' The key is the text "BackgroundTemplate" produced by NameOf, so the theme dictionary
            ' must use exactly that key.
            ResourceBackgroundTemplate = dictionary(NameOf(BackgroundTemplate))
            ' Overriding the View metadata for this type lets View_Changed reapply both settings
            ' whenever a new view is assigned.
            ViewProperty.OverrideMetadata(GetType(TabControlExtendido), New FrameworkPropertyMetadata(New PropertyChangedCallback(AddressOf View_Changed)))
        End Sub

#End Region

#Region "Add Command"

        ''' <summary>
        ''' Enable or disable the add button
        ''' </summary>
        Public Property ShowAddButton As Boolean
            Get
                Return CBool(GetValue(ShowAddButtonProperty))
            End Get
            Set
                SetValue(ShowAddButtonProperty, Value)
            End Set
        End Property


        ''' <summary>
        ''' Add button and command
        ''' </summary>
        Public Property AddCommand As ICommand
            Get
                Return TryCast(GetValue(AddCommandProperty), ICommand)
            End Get
            Set
                SetValue(AddCommandProperty, Value)
            End Set
        End Property

        Public Overrides Function AddNewTabItem() As Object
            ' A command is expected to add the item itself, typically into a bound source, so the
            ' last item is returned as the new tab. Only when AddCommand is Nothing does the base
            ' behaviour run.
            If AddCommand IsNot Nothing Then
                AddCommand.Execute(Nothing)
                Return Items.Cast(Of Object)().LastOrDefault()
            Else
                Return MyBase.AddNewTabItem()
            End If
        End Function

        Private Shared Sub View_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
            UpdateNewButtonShowMode(obj)
            UpdateHeaderLocation(obj)
        End Sub

        Private Shared Sub ShowAddButton_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
            UpdateNewButtonShowMode(obj)
        End Sub

        Private Shared Sub UpdateNewButtonShowMode(obj As DependencyObject)
            Dim tabControl = CType(obj, TabControlExtendido)
            ' With no view yet nothing is applied; View_Changed applies the value once a view
            ' arrives.
            If tabControl.View IsNot Nothing Then
                ' IIf returns Object, so the chosen mode is converted with CInt before it is
                ' assigned.
                tabControl.View.NewButtonShowMode = CInt(IIf(tabControl.ShowAddButton, NewButtonShowMode.InTabPanel, NewButtonShowMode.NoWhere))
            End If
        End Sub

#End Region

#Region "Headers Location"
        Public Property HeadersLocation As HeaderLocation
            Get
                Return CType(GetValue(HeadersLocationProperty), HeaderLocation)
            End Get
            Set
                SetValue(HeadersLocationProperty, Value)
            End Set
        End Property

        Private Shared Sub HeadersLocation_Changed(obj As DependencyObject, e As DependencyPropertyChangedEventArgs)
            UpdateHeaderLocation(obj)
        End Sub

        Private Shared Sub UpdateHeaderLocation(obj As DependencyObject)
            Dim tabControl = CType(obj, TabControlExtendido)
            If tabControl.View IsNot Nothing Then
                tabControl.View.HeaderLocation = tabControl.HeadersLocation
            End If
        End Sub
#End Region

#Region "Ordenar"

        Public Event TabItemMovidoEvent As EventHandler

        Public Sub New()
            ' AllowDrop must be on for the Drop handler to receive tab drags at all.
            AllowDrop = True
            BackgroundTemplate = ResourceBackgroundTemplate
        End Sub

        Public Sub AvisarTabItemMovido()
            RaiseEvent TabItemMovidoEvent(Me, EventArgs.Empty)
        End Sub

        Private Sub TabItem_PreviewMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles MyBase.PreviewMouseMove
            ' Only movement with the left button held starts a drag; plain hovering is ignored.
            If Mouse.PrimaryDevice.LeftButton <> MouseButtonState.Pressed Then
                Exit Sub
            End If
            Dim tab As DXTabItem = TabItemFromMouseEvent(e)
            If tab Is Nothing Then
                Exit Sub
            End If

            ' The data is stored under the DXTabItem type, matching the GetData lookup in
            ' TabItem_Drop. Marking the event handled stops it from reaching other handlers.
            DragDrop.DoDragDrop(tab, New DataObject(GetType(DXTabItem), tab), DragDropEffects.All)
            e.Handled = True
        End Sub

        Private Function TabItemFromMouseEvent(ByVal e As MouseEventArgs) As DXTabItem
            ' e.Source is not always the tab. Otherwise the code walks up from the element
            ' actually hit to its header container and then to the owning tab, so a press on
            ' header content still finds its tab.
            Dim TabItem As DXTabItem = TryCast(e.Source, DXTabItem)
            If TabItem Is Nothing Then
                Dim HCP As Native.HeaderContainerPresenter = (TryCast(e.OriginalSource, FrameworkElement)?.VisualTreeAncestor(Of Native.HeaderContainerPresenter)())
                If HCP IsNot Nothing Then
                    TabItem = HCP.VisualTreeAncestor(Of DXTabItem)()
                End If
            End If
            Return TabItem
        End Function

        Private Function CanReorder() As Boolean
            Return ItemsSource Is Nothing OrElse (TypeOf ItemsSource Is IList AndAlso TypeOf ItemsSource Is INotifyCollectionChanged)
        End Function

        ''' <summary>
        ''' Reordena las pestañas en la lista Itemsource, afectando a su control que 
        ''' a su vez, refrescará su lista de pestañas
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        ''' <remarks></remarks>
        Private Sub TabItem_Drop(sender As Object, e As DragEventArgs) Handles MyBase.Drop
            Dim sourceItem As DXTabItem = TryCast(e.Data.GetData(GetType(DXTabItem)), DXTabItem)

            ' Unbound control: the tabs are the items themselves, so they are moved directly in
            ' Items.
            If ItemsSource Is Nothing Then
                'e.Source es el control donde se soltó.
                Dim Target As DXTabItem
                If TypeOf e.Source Is DXTabItem Then
                    Target = TryCast(e.Source, DXTabItem)
                Else
                    Target = DirectCast(e.Source, DependencyObject).VisualTreeAncestor(Of DXTabItem)()
                End If

                ' Example with tabs A,B,C,D. Dragging A onto C gives indexes 0 and 2; removing A
                ' leaves B,C,D, and inserting at 2 gives B,C,A,D. Dragging D onto B gives A,D,B,C.
                ' The target index is read before the removal, so the tab lands after the target
                ' when it moves right and before it when it moves left.
                If Target IsNot Nothing AndAlso sourceItem IsNot Nothing AndAlso (Not sourceItem.Equals(Target)) AndAlso Items.Contains(sourceItem) Then
                    Dim sourceIndex As Integer = Items.IndexOf(sourceItem)
                    Dim targetIndex As Integer = Items.IndexOf(Target)

                    Items.Remove(sourceItem)
                    Items.Insert(targetIndex, sourceItem)

                    SelectedIndex = targetIndex

                    AvisarTabItemMovido()

                End If
            ElseIf TypeOf ItemsSource Is IList AndAlso TypeOf ItemsSource Is INotifyCollectionChanged Then
                Dim targetItem As DXTabItem = DirectCast(e.OriginalSource, FrameworkElement).VisualTreeAncestor(Of DXTabItem)()

                ' Requiring the same Owner ignores tabs dragged in from another tab control.
                If targetItem IsNot Nothing AndAlso sourceItem IsNot Nothing AndAlso targetItem IsNot sourceItem AndAlso sourceItem.Owner Is targetItem.Owner Then
                    ' Without an ItemTemplate the list holds the DXTabItem objects themselves.
                    ' With a template, each tab's DataContext is its data item, and that is what
                    ' is looked up in the list.
                    Dim valueSelector As Func(Of DXTabItem, Object) = Function(tab As DXTabItem)
                                                                          If ItemTemplate Is Nothing Then
                                                                              Return tab
                                                                          Else
                                                                              Return tab.DataContext
                                                                          End If
                                                                      End Function

                    Dim sourceData As Object = valueSelector(sourceItem)

                    Dim list As IList = DirectCast(ItemsSource, IList)
                    Dim sourceIndex As Integer = list.IndexOf(sourceData)
                    Dim targetIndex As Integer = list.IndexOf(valueSelector(targetItem))

                    list.Remove(sourceData)
                    list.Insert(targetIndex, sourceData)

                    ' Selecting by data item keeps the moved tab selected after the list is
                    ' reordered.
                    SelectedItem = sourceData

                    AvisarTabItemMovido()

                End If
            End If
        End Sub
#End Region

    End Class

End Namespace
