' Tree node that shows an error message with an error icon, displayed as a parent. When it is
' built from an exception, its Display command opens that exception in a box.
Imports ValmeZo
Imports ValmeZo.Language

Friend Class NodoError
    Inherits Nodo
    Private ReadOnly Exception As Exception

    Private ReadOnly MostrarCommand As New Comando(Literals.Display, Sub() UserInteraction.Box(Exception))

    Public Sub New(ex As Exception)
        Me.New(Literals._Error)
        Exception = ex
        Comandos = {MostrarCommand}
    End Sub

    Public Sub New(msg As String)
        Texto = msg
        MostrarComoPadre = True
        Icono = Recursos.BitmapImage("/Resources/img/16x16/error.png")
        Dropable = False
        Comandos = {MostrarCommand}
    End Sub
End Class
