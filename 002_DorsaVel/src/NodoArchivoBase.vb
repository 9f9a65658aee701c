' Tree node for a single file. It shows the file name and icon, offers open-location, delete and
' rename commands, and reports a warning while the file no longer exists on disk. The constructor
' refreshes the FileInfo first so that the name and icon match the current file.
Imports System.IO
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql

Public Class NodoArchivoBase
    Inherits Nodo

    Public ReadOnly FileInfo As FileInfo

    Protected ReadOnly AbrirUbicacionCommand As New Comando(Literals.OpenLocation, Sub() FileInfo.AbrirUbicacion)

    Protected ReadOnly EliminarCommand As New Comando(Literals.Delete,
                                                      Sub() Eliminar()) With {.Icono = Recursos.BitmapImage("/Resources/img/16x16/delete2.png")}

    Protected ReadOnly RenombrarCommand As New Comando(Literals.Rename, Sub() Renombrar())

    Public Sub New(fileinfo As FileInfo)
        Me.FileInfo = fileinfo
        Me.FileInfo.Refresh()
        Texto = Me.FileInfo.Name
        Icono = fileinfo.ToImageSource
        Comandos = New Comando() {AbrirUbicacionCommand, EliminarCommand, RenombrarCommand}
        Me.ObtenedorAvisos = Function() GetAvisos()
        Me.AutoVerificarAvisos = True
    End Sub

    Public Overridable Sub Eliminar()
        FileInfo.EliminarArchivoPidiendoConfirmacion
        ' The node is removed only when the file is really gone, so a declined confirmation leaves
        ' it in the tree.
        If FileInfo.ExistsNow = False Then EliminarNodo()
    End Sub

    Public Overridable Sub Renombrar()
        If FileInfo.Renombrar IsNot Nothing Then
            NodoPadre.Actualizar()
        End If
    End Sub

    Private Iterator Function GetAvisos() As IEnumerable(Of Aviso)
        If FileInfo.ExistsNow = False Then Yield New Aviso(Literals.TheFileDoesNotExists)
    End Function
End Class
