' Gives list controls a common base: a WPF control that shows an ObservableCollection of T, with a
' template generated from one XAML text and commands to add, edit and delete items. A subclass
' calls OverrideTemplate from its shared constructor. That call rewrites the base XAML so its
' placeholder names the subclass, parses it, and makes the result that type's default Template.
' Once the template is applied, the ListView part PART_ListView feeds SelectedItem. NewItem, Edit
' and Delete call the subclass's CreateNewItem and EditItem, change DataTarget and report changes
' through OnItemsCollectionChanged.
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Paneles
Imports System.Collections.ObjectModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports System.Xml

Namespace Controls
Partial Public MustInherit Class ListViewBase(Of T)
    Inherits Control
    Implements ISortableListControl(Of T)

    ''' ----------------------------------------------------------------------------------------------------
    Protected Shared ReadOnly BaseTemplateFileContent As String = Recursos.ReadTextFile(New Uri("pack://application:,,,/DorsaVel;component/Themes/ListViewBaseTemplate.xaml", UriKind.Absolute))

    Public MustOverride ReadOnly Property Caption() As String

    ''' ----------------------------------------------------------------------------------------------------
    Protected Shared Sub OverrideTemplate(type As Type)
        ' Installs the dictionary entry stored under the Type itself as the default
        ' Control.Template for that type only. Subclasses call this from their shared
        ' constructors, which run before any instance of them exists.
        Dim resourceDictionary As ResourceDictionary = GetResourceDictionary(type)
        Control.TemplateProperty.OverrideMetadata(type, New FrameworkPropertyMetadata(resourceDictionary(type)))
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Function GetResourceDictionary(type As Type) As ResourceDictionary
        Dim str As String = GetTemplateFileContent(type)
        Using memoryStream = New MemoryStream()
            Using streamWriter = New StreamWriter(memoryStream)
                streamWriter.Write(str)
                ' Flush pushes the buffered characters into memoryStream, and Position = 0 rewinds
                ' it. Without either step the XmlReader would see an incomplete document or start
                ' at the end.
                streamWriter.Flush()
                memoryStream.Position = 0

                ' The root of the template file must be a ResourceDictionary, or the DirectCast
                ' throws. The streams are disposed only after Load has read them.
                Return DirectCast(XamlReader.Load(XmlReader.Create(memoryStream)), ResourceDictionary)
            End Using
        End Using
    End Function

    ''' ----------------------------------------------------------------------------------------------------
    Private Shared Function GetTemplateFileContent(type As Type) As String
        ' BaseTemplateFileContent is Shared in a generic class, so each closed type such as
        ' ListViewBase(Of Cube) reads the file once for itself. Replace returns new strings, so
        ' that field is never altered.
        Dim baseTemplateContent As String = ListViewBase(Of T).BaseTemplateFileContent

        Dim nsSuffix As String
        ' A subclass outside this namespace cannot be named with the existing controls prefix, so
        ' a second prefix, lvns, is declared for it.
        If type.Namespace <> GetType(ListViewBase(Of T)).Namespace Then
            Dim s As String = "xmlns:controls=""clr-namespace:DorsaVel.Controls;assembly=DorsaVel"""
            Dim nsDec As String = String.Format("xmlns:lvns=""clr-namespace:{0};assembly={1}""", type.Namespace, type.Assembly.AssemblyName)
            ' The declaration is inserted right after the controls declaration, but only if the
            ' template contains that text exactly as in s.
            baseTemplateContent = baseTemplateContent.Replace(s, String.Format("{0} {1}", s, nsDec))
            nsSuffix = "lvns"
        Else
            nsSuffix = "controls"
        End If

        ' Example: a subclass declared in this same Controls namespace, such as ListViewCubes,
        ' turns every controls:ListViewBase(T) into controls:ListViewCubes. A subclass elsewhere
        ' gets lvns: followed by its Name.
        Return baseTemplateContent.Replace("controls:ListViewBase(T)", String.Format("{0}:{1}", nsSuffix, type.Name))
    End Function

#Region "DataTarget"
    ''' ----------------------------------------------------------------------------------------------------
    Public Shared ReadOnly ItemsProperty As DependencyProperty = DependencyProperty.Register("Items", _
        GetType(ObservableCollection(Of T)), GetType(ListViewBase(Of T)), New FrameworkPropertyMetadata(AddressOf OnItemsPropertyChanged))

    ''' <summary>
    ''' Source of data (relative to the ListViewBase)
    ''' </summary>
    Public Property DataTarget() As ObservableCollection(Of T) Implements ISortableListControl(Of T).DataTarget
        Set(value As ObservableCollection(Of T))
            ' The CLR name DataTarget differs from the registered name Items. The setter goes
            ' through SetValue, so the change callback runs.
            SetValue(ItemsProperty, value)
        End Set
        Get
            Return DirectCast(GetValue(ItemsProperty), ObservableCollection(Of T))
        End Get
    End Property

    ''' <summary>
    ''' Runs only when DataTarget is set to a different collection object. Adding or removing items
    ''' inside it does not trigger this, which is why NewItem, Edit and Delete call
    ''' OnItemsCollectionChanged themselves.
    ''' </summary>
    Private Shared Sub OnItemsPropertyChanged(lv As ListViewBase(Of T), e As DependencyPropertyChangedEventArgs)
        lv.OnItemsChanged()
    End Sub
#End Region

#Region "ListViewCommands, ItemCommands, ItemTemplate, ShowNewItemButton - propierties"
    ''' ----------------------------------------------------------------------------------------------------
    Private Shared ReadOnly ListViewCommandsPropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("ListViewCommands", _
        GetType(IEnumerable(Of Comando)), GetType(ListViewBase(Of T)), New FrameworkPropertyMetadata)
    ''' <summary>
    ''' The key is private, so only this class and subclasses (through the Protected setter) can
    ''' assign the list.
    ''' </summary>
    Public Shared ReadOnly ListViewCommandsProperty As DependencyProperty = ListViewCommandsPropertyKey.DependencyProperty

    ''' <summary>
    ''' Commands that goes over all the list
    ''' </summary>
    Public Property ListViewCommands() As IEnumerable(Of Comando)
        Get
            Return DirectCast(GetValue(ListViewCommandsProperty), IEnumerable(Of Comando))
        End Get
        Protected Set(value As IEnumerable(Of Comando))
            SetValue(ListViewCommandsPropertyKey, value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Private Shared ReadOnly ItemCommandsPropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("ItemCommands", _
        GetType(IEnumerable(Of Comando)), GetType(ListViewBase(Of T)), New FrameworkPropertyMetadata)
    Public Shared ReadOnly ItemCommandsProperty As DependencyProperty = ItemCommandsPropertyKey.DependencyProperty

    ''' <summary>
    ''' Commands that works over the selected item
    ''' </summary>
    Public Property ItemCommands() As IEnumerable(Of Comando)
        Get
            Return DirectCast(GetValue(ItemCommandsProperty), IEnumerable(Of Comando))
        End Get
        Protected Set(value As IEnumerable(Of Comando))
            SetValue(ItemCommandsPropertyKey, value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Protected Shared ReadOnly ItemTemplatePropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("ItemTemplate", _
        GetType(DataTemplate), GetType(ListViewBase(Of T)), New FrameworkPropertyMetadata)
    ''' <summary>
    ''' Unlike the other keys, this one is Protected so each subclass's shared constructor can give
    ''' its own item template as the default value.
    ''' </summary>
    Public Shared ReadOnly ItemTemplateProperty As DependencyProperty = ItemTemplatePropertyKey.DependencyProperty

    ''' <summary>
    ''' Template used for draw the item
    ''' </summary>
    Public Property ItemTemplate() As DataTemplate
        Get
            Return DirectCast(GetValue(ItemTemplateProperty), DataTemplate)
        End Get
        Protected Set(value As DataTemplate)
            SetValue(ItemTemplatePropertyKey, value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public Shared ReadOnly ShowNewItemButtonProperty As DependencyProperty = DependencyProperty.Register("ShowNewItemButton", _
        GetType(Boolean), GetType(ListViewBase(Of T)), New FrameworkPropertyMetadata(True))

    Public Property ShowNewItemButton() As Boolean
        Get
            Return CBool(GetValue(ShowNewItemButtonProperty))
        End Get
        Set(value As Boolean)
            SetValue(ShowNewItemButtonProperty, value)
        End Set
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Private Shared ReadOnly SelectedItemPropertyKey As DependencyPropertyKey = _
        DependencyProperty.RegisterReadOnly("SelectedItem", GetType(T), GetType(ListViewBase(Of T)), New FrameworkPropertyMetadata)
    Public Shared ReadOnly SelectedItemProperty As DependencyProperty = SelectedItemPropertyKey.DependencyProperty

    ''' <summary>
    ''' Written only by OnListViewSelectionChanged through the private key. It mirrors the
    ''' ListView's selection and holds Nothing (T's default) when nothing is selected.
    ''' </summary>
    Public Property SelectedItem() As T
        Get
            Return CType(GetValue(SelectedItemProperty), T)
        End Get
        Private Set(value As T)
            SetValue(SelectedItemPropertyKey, value)
        End Set
    End Property

#End Region

    ''' ----------------------------------------------------------------------------------------------------
    Public Overridable ReadOnly Property ButtonNewCaption As String
        Get
            Return ValmeZo.Language.Literals._New
        End Get
    End Property

    ''' ----------------------------------------------------------------------------------------------------
    Public Property ItemDoubleClickCommand As Comando

    ''' <summary>
    ''' These commands are instance properties initialized before the constructor body runs. Sub New
    ''' can therefore put them in the command lists, and subclass constructors can later rename the
    ''' same objects. The edit and delete lambdas forward their argument, and their last lambda is
    ''' true only for a non-Nothing argument.
    ''' </summary>
    Public ReadOnly Property NewItemCommand As New Comando(ValmeZo.Language.Literals._New,
                                                               Sub() NewItem(),
                                                               Nothing) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/add2.png")}
    Public ReadOnly Property EditCommand As New Comando(ValmeZo.Language.Literals.Edit,
                                                               Sub(__) Edit(__),
                                                               Function(ds) ds IsNot Nothing)

    Public ReadOnly Property DeleteCommand As New Comando(ValmeZo.Language.Literals.Delete,
                                                               Sub(__) Delete(__),
                                                               Function(ds) ds IsNot Nothing) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")}

    ''' ----------------------------------------------------------------------------------------------------
    Public Sub New()
        MyBase.New()

        ListViewCommands = New Comando() {NewItemCommand}
        ItemCommands = New Comando() {EditCommand, DeleteCommand}

        ' Points at the same object as EditCommand, so renaming EditCommand in a subclass also
        ' affects it.
        ItemDoubleClickCommand = EditCommand
    End Sub

    ''' <summary>
    ''' WithEvents ties OnListViewSelectionChanged to whichever ListView is stored here. Storing a
    ''' new one when the template is re-applied moves the handler to it.
    ''' </summary>
    Private WithEvents _ListView As ListView

    ''' ----------------------------------------------------------------------------------------------------
    Public Overrides Sub OnApplyTemplate()
        MyBase.OnApplyTemplate()

        _ListView = Me.FindTemplateElement(Of ListView)("PART_ListView")

        Dim sortableListHelper As New SortableListHelper(Of T)(Me, _ListView)
    End Sub

    Private Sub OnListViewSelectionChanged(sender As Object, e As SelectionChangedEventArgs) Handles _ListView.SelectionChanged
        Me.SelectedItem = CType(_ListView.SelectedItem, T)
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public Overridable Sub OnItemsChanged()
        'Optional
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public Overridable Sub OnItemsCollectionChanged()
        'Optional
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Protected MustOverride Function CreateNewItem() As T

    ''' ----------------------------------------------------------------------------------------------------
    Public Overridable Sub NewItem()
        Dim IItem As T = CreateNewItem()

        ' A Nothing result leaves DataTarget untouched and skips the hook. Otherwise the item is
        ' appended at the end.
        If IItem IsNot Nothing Then
            DataTarget.Add(IItem)
            OnItemsCollectionChanged()
        End If
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Protected MustOverride Function EditItem(item As T) As T

    ''' ----------------------------------------------------------------------------------------------------
    Public Overridable Sub Edit(item As T)
        ' EditItem may return a different object to take the original's place, the same object
        ' changed in place, or Nothing.
        Dim NewItem As T = EditItem(item)

        ' Only a non-Nothing result that IsEqual judges different replaces the item. Every other
        ' result, Nothing included, falls through to the refresh.
        If Not NewItem.IsEqual(item) AndAlso NewItem IsNot Nothing Then
            ' The index is taken before removal so the replacement goes back into the same slot:
            ' an item at index 2 is removed and the new one inserted at 2. The item must be in
            ' DataTarget, since IndexOf gives -1 otherwise.
            Dim index As Integer = DataTarget.IndexOf(item)
            DataTarget.Remove(item)
            DataTarget.Insert(index, NewItem)
            OnItemsCollectionChanged()
        Else
            'Orden de la lista pudo modificarse
            _ListView.Items.Refresh()
        End If
    End Sub

    ''' ----------------------------------------------------------------------------------------------------
    Public Overridable Sub Delete(item As T)
        ' Removes only the first occurrence. The hook fires even if the item was not in the list.
        DataTarget.Remove(item)
        OnItemsCollectionChanged()
    End Sub

End Class

End Namespace
