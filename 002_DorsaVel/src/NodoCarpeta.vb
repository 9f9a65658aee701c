' Abstract base for folder nodes, giving each a closed-folder icon and disabling dropping.
Imports ValmeZo
#If windows Then
Imports System.Windows.Interop
#End If

Public MustInherit Class NodoCarpeta
    Inherits Nodo
    Public Sub New()
        Me.Icono = Recursos.BitmapImage("/Resources/img/16x16/folder_closed.png")
        Dropable = False
    End Sub

End Class
