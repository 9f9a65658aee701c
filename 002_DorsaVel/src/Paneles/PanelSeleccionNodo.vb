' Shows a tree of Nodo items for picking one or several of them. Callers fill
' PanelSeleccionNodoOptions, either around an existing root or around loose nodes wrapped in a
' container, and then call SelectSingleNode or SelectMultipleNodes. These build the panel,
' preselect what DefaultSelected matches and show it with MostrarVentana. On acceptance they cast
' the selection back to T; on cancel they look up the DefaultSelected matches again.
Imports DorsaVel.Controls
Imports ValmeZo
Imports ValmeZo.Language.Literals
Imports DorsaVel.Behaviors

Namespace Paneles
''' <summary>
''' Only DefaultSelected is typed to T; the interface sees every member as Nodo. Both constructors
''' default StartSize to 300 by 450.
''' </summary>
Public Class PanelSeleccionNodoOptions(Of T As Nodo)
    Implements IPanelSeleccionNodoOptions(Of T)

    Public Property Title As String Implements IPanelSeleccionNodoOptions(Of T).Title
    Public Property Description As String Implements IPanelSeleccionNodoOptions(Of T).Description
    Public Property DescriptionImage As String Implements IPanelSeleccionNodoOptions(Of T).DescriptionImage
    Public Property RootNode As Nodo Implements IPanelSeleccionNodoOptions(Of T).RootNode
    Public Property DefaultSelected As Predicate(Of T)
    Private ReadOnly Property IPanelSeleccionNodoOptions_DefaultSelected As Predicate(Of Nodo) Implements IPanelSeleccionNodoOptions(Of T).DefaultSelected
        Get
            ' Adapts the typed predicate by casting each Nodo to T. When DefaultSelected is
            ' Nothing, the adapter is Nothing too. A node that is not a T makes CType throw
            ' InvalidCastException.
            Return If(DefaultSelected Is Nothing, Nothing, New Predicate(Of Nodo)(Function(n As Nodo) DefaultSelected(CType(n, T))))
        End Get
    End Property
    Public Property SelectionValidator As Predicate(Of Nodo) Implements IPanelSeleccionNodoOptions(Of T).SelectionValidator
    Public Property StartSize As System.Windows.Size Implements IPanelSeleccionNodoOptions(Of T).StartSize

    Public Property ShowSearch As Boolean Implements IPanelSeleccionNodoOptions(Of T).ShowSearch

    Public Property UpdateNodesCommand As Comando Implements IPanelSeleccionNodoOptions(Of T).UpdateNodesCommand

    Sub New(rootNode As Nodo)
        StartSize = New System.Windows.Size(300, 450)
        Me.RootNode = rootNode
    End Sub
    ''' <summary>
    ''' Wraps loose nodes in a NodoContenedor so the tree still gets a single root.
    ''' </summary>
    Sub New(nodes As IEnumerable(Of Nodo))
        StartSize = New System.Windows.Size(300, 450)
        RootNode = New NodoContenedor(nodes)
    End Sub
    Private Class NodoContenedor
        Inherits Nodo

        Sub New(ByVal nodos As IEnumerable(Of Nodo))
            MostrarComoPadre = False
            AutoExpandir = True
            ObtenedorHijos = Function() nodos
            ConstructorNodos = Function(n As Nodo)
                                   ' A node that already has a NodoPadre is detached with
                                   ' EliminarNodo before it becomes a child of this container.
                                   If n.NodoPadre IsNot Nothing Then n.EliminarNodo()
                                   Return n
                               End Function
        End Sub
    End Class
End Class
Public Class PanelSeleccionNodo
    Inherits PanelBase

    Public ReadOnly Property SelectedNode As Nodo
        Get
            Return CType(treeView.SelectedItem, Nodo)
        End Get
    End Property
    Public ReadOnly Property SelectedNodes As IEnumerable(Of Nodo)
        Get
            Return treeView.SelectedItems(Of Nodo)
        End Get
    End Property
    Public Property Description As String
    Public Property DescriptionImage As String
    Private ReadOnly Validation As Predicate(Of Nodo)
    ''' <summary>
    ''' Until the options supply one, this is a Comando built from an empty Sub and a Function
    ''' returning False.
    ''' </summary>
    Public Property UpdateNodesCommand As New Comando(Sub() Return, Function() False)
    Public Property ShowSearch As Boolean
    ''' <summary>
    ''' Muestra un formulario para seleccionar un Nodo
    ''' </summary>
    ''' <param name="options">Opciones del panel</param>
    Private Sub New(options As IPanelSeleccionNodoOptions(Of Nodo), isMultiSelection As Boolean)
        MyBase.New(options.Title)
        InitializeComponent()
        Description = options.Description
        DescriptionImage = options.DescriptionImage
        TreeViewSelectionMultipleBehavior.SetAllowMultipleSelection(treeView, isMultiSelection)
        treeView.NodoPadre = options.RootNode
        Validation = options.SelectionValidator
        ShowSearch = options.ShowSearch
        If options.UpdateNodesCommand IsNot Nothing Then UpdateNodesCommand = options.UpdateNodesCommand
        DataContext = New Clon(Me)
        StartSize = New System.Windows.Size(300, 450)
        AcceptIconVisible = False
    End Sub

    Private Sub OnTreeViewMouseDoubleClick(sender As Object, e As System.Windows.Input.MouseButtonEventArgs) Handles treeView.MouseDoubleClick
        If SelectedNode IsNot Nothing Then Aceptar()
    End Sub


    ''' <summary>
    ''' When a SelectionValidator is set, its verdict is final, and it receives SelectedNode even
    ''' when that is Nothing. Without one, saving needs a SelectedNode or at least one SelectedItems
    ''' entry.
    ''' </summary>
    Public Overrides Function GuardarCambios() As Boolean
        If Validation IsNot Nothing Then
            Return Validation(SelectedNode)
        ElseIf SelectedNode Is Nothing AndAlso treeView.SelectedItems.Count = 0 Then
            Box(YouMustSelectAnItem)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Muestra un diálogo para seleccionar una opción
    ''' </summary>
    ''' <param name="options">Opciones del panel</param>
    ''' <returns>El nodo seleccionado</returns>
    Public Shared Function SelectSingleNode(Of T As Nodo)(options As PanelSeleccionNodoOptions(Of T)) As T
        Dim p As New PanelSeleccionNodo(options, False)

        ' Preselection happens before the dialog opens, so the default choice is already selected.
        If options.DefaultSelected IsNot Nothing Then p.treeView.SelectNode(options.DefaultSelected)

        If VentanaBase.MostrarVentana(p) Then
            Return CType(p.SelectedNode, T)
        Else
            ' When the dialog is cancelled, the result is the node matching DefaultSelected,
            ' looked up again, or Nothing when there is no predicate.
            Return If(options.DefaultSelected Is Nothing, Nothing, p.treeView.FindNode(options.DefaultSelected))
        End If
    End Function
    ''' <summary>
    ''' Muestra un diálogo para seleccionar una o varias opciones. Se puede buscar y actualizar.
    ''' </summary>
    ''' <param name="options">Opciones del panel</param>
    ''' <returns>Las opciones seleccionadas</returns>
    Public Shared Function SelectMultipleNodes(Of T As Nodo)(options As PanelSeleccionNodoOptions(Of T)) As IEnumerable(Of T)
        Dim p As New PanelSeleccionNodo(options, True)

        If options.DefaultSelected IsNot Nothing Then p.treeView.SelectMultipleNodes(options.DefaultSelected)
        If VentanaBase.MostrarVentana(p) Then
            ' Cast(Of T) is deferred, so a selected node that is not a T throws only when the
            ' result is enumerated.
            Return p.SelectedNodes.Cast(Of T)()
        Else
            ' When the dialog is cancelled and there is no predicate, the result is Nothing rather
            ' than an empty sequence.
            Return If(options.DefaultSelected Is Nothing, Nothing, p.treeView.FindNodes(options.DefaultSelected, True))
        End If
    End Function


End Class
End Namespace
