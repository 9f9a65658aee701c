' Builds a nested DevExpress bar menu from a tree of ICommonBusinessItem objects and creates child
' entries only when they are first needed. The shared constructor registers a custom link, link
' control and strategy for this item type. The strategy's OnMouseEnter calls PopulateItems the
' first time the pointer enters. PopulateItems turns each object into a plain button or another
' container, and every entry carries the same command. Each sub-item's visibility is bound to its
' own IsEnabled, which follows the wrapped command's CanExecute.
Imports ValmeZo
Imports Crono.Sql
Imports System.Windows
Imports DevExpress.Xpf.Bars


Namespace Reports

Public Class BarSubItemIObjetoContainer
    Inherits BarSubItem

    Private Class BarSubItemIObjetoContainerLink
        Inherits BarSubItemLink
    End Class

    Private Class BarSubItemIObjetoContainerLinkControl
        Inherits BarSubItemLinkControl
    End Class

    Public Class BarSubItemIObjetoContainerLinkControlStrategy
        Inherits BarSubItemLinkControlStrategy

        ''' <summary>
        ''' Shadows the base property and converts the strategy's Item to this container type.
        ''' </summary>
        Public Shadows ReadOnly Property BarSubItem As BarSubItemIObjetoContainer
            Get
                Return Item
            End Get
        End Property

        Private Property IsSubItemPopulated As Boolean

        Public Sub New(ByVal instance As IBarItemLinkControl)
            MyBase.New(instance)
        End Sub

        ''' <summary>
        ''' IsSubItemPopulated guards each strategy, while ItemsCargados inside PopulateItems guards
        ''' the item itself. A second strategy on the same item therefore cannot add the children
        ''' twice.
        ''' </summary>
        Public Overrides Function OnMouseEnter(ByVal args As Input.MouseEventArgs) As Boolean
            If IsSubItemPopulated = False Then
                BarSubItem.PopulateItems()
                IsSubItemPopulated = True
            End If

            Return MyBase.OnMouseEnter(args)
        End Function
    End Class

    Private ReadOnly Objects As IEnumerable(Of ICommonBusinessItem)
    Private ReadOnly Commando As Comando
    Private ItemsCargados As Boolean

    Shared Sub New()
        BarItemLinkCreator.Default.RegisterObject(GetType(BarSubItemIObjetoContainer), GetType(BarSubItemIObjetoContainerLink), Function(x) New BarSubItemIObjetoContainerLink())
        BarItemLinkControlCreator.Default.RegisterObject(GetType(BarSubItemIObjetoContainerLink), GetType(BarSubItemIObjetoContainerLinkControl), Function(x) New BarSubItemIObjetoContainerLinkControl())
        BarItemLinkControlStrategyCreator.Default.RegisterObject(GetType(BarSubItemIObjetoContainerLink), GetType(BarSubItemIObjetoContainerLinkControlStrategy), Function(linkControl) New BarSubItemIObjetoContainerLinkControlStrategy(CType(linkControl, IBarItemLinkControl)))
    End Sub

    Public Sub New(ByVal name As String, ByVal objects As IEnumerable(Of ICommonBusinessItem), ByVal command As Comando)
        Me.Objects = objects
        Me.Commando = command
        ' The sub-item's own command does nothing when executed but reports the real command's
        ' CanExecute. The real command is kept in Commando and handed down to the children.
        Me.Command = New Comando(Sub()
                                 End Sub, Function(f) command.CanExecute(f))
        ' Hides the entry whenever it is disabled, so entries the command cannot run on disappear
        ' instead of greying out.
        SetBinding(IsVisibleProperty, New System.Windows.Data.Binding("IsEnabled") With {.RelativeSource = System.Windows.Data.RelativeSource.Self})
        Me.Content = name
    End Sub

    Public Sub New(ByVal obj As ICommonBusinessItem, ByVal command As Comando)
        Me.New(obj.CurrentLocalizedName, obj.Items.EmptyIfNull.OfType(Of ICommonBusinessItem), command)

        ' A non-folder keeps the real command and runs it with the object as CommandParameter. A
        ' folder keeps the no-op command, so clicking it only opens its submenu.
        If obj.EsCarpeta = False Then Me.Command = command
    End Sub

    Private Sub PopulateItems()
        If ItemsCargados = False Then
            For Each i As BarItem In GetNewItems()
                Items.Add(i)
            Next

            ItemsCargados = True
        End If
    End Sub

    ''' <summary>
    ''' The Select is deferred, so each enumeration creates new BarItem instances.
    ''' </summary>
    Public Function GetNewItems() As IEnumerable(Of BarItem)
        Return Objects.Select(Function(obj) CreateBarItemOf(obj, Commando))
    End Function

    Private Shared Function CreateBarItemOf(ByVal o As ICommonBusinessItem, ByVal command As System.Windows.Input.ICommand) As BarItem
        Dim B As BarItem

        ' Example: a non-folder whose Items is Nothing or empty becomes a BarButtonItem. A folder
        ' with zero items still becomes an empty container. A non-folder with children becomes a
        ' container whose own click runs the command.
        If o.EsCarpeta = False AndAlso o.Items.EmptyIfNull.Count = 0 Then
            B = New BarButtonItem() With {
                .Content = o.CurrentLocalizedName,
                .Command = command
            }
        Else
            B = New BarSubItemIObjetoContainer(o, command)
        End If

        ' Both kinds of entry pass the business object to the command.
        B.CommandParameter = o
        B.AssignUniqueName(o.Name)
        B.Glyph = o.Icono

        Return B
    End Function

End Class
End Namespace
