' Shows Nodo objects in a tree inside a dialog with no accept icon and no cancel button. A single
' parent node is given to treeView.NodoPadre, and a sequence of nodes is added as items. Both ways
' go through the Object-title constructor.
Imports System.Windows
Imports DorsaVel.Paneles

Namespace Paneles
Public Class PanelMostrarNodos
    Inherits PanelBase

    Public Sub New(titulo As Object)
        MyBase.New(CType(titulo, String))

        InitializeComponent

        StartSize = New Size(350, 450)
        AcceptIconVisible = False
        MostrarBtnCancelar = False
    End Sub

    Public Sub New(titulo$, nodoPadre As Nodo)
        ' This constructor chains to the Object-title constructor for the title, size and button
        ' setup before it attaches the parent node.
        Me.New(CType(titulo, Object))

        treeView.NodoPadre = nodoPadre
    End Sub

    Public Sub New(titulo$, nodos As IEnumerable(Of Nodo))
        Me.New(CType(titulo, Object))

        ' Nodes are added as top-level items in the order of the sequence.
        For Each x In nodos
            treeView.Items.Add(x)
        Next x
    End Sub

    Public Shared Sub Mostrar(titulo$, nodoPadre As Nodo)
        ' The dialog result is not used.
        VentanaBase.MostrarVentana(New PanelMostrarNodos(titulo, nodoPadre))
    End Sub

    Public Shared Sub Mostrar(titulo$, nodos As IEnumerable(Of Nodo))
        VentanaBase.MostrarVentana(New PanelMostrarNodos(titulo, nodos))
    End Sub
End Class
End Namespace
