' Tree node for a file-system folder that lists its contents on demand. ChildrenGetter supplies
' DirectoryInfo and FileInfo objects, and ConstructorNodos turns each into a NodoCarpetaArchivo or
' a NodoArchivoBase, so the tree recurses through subfolders.
Imports System.IO
Imports ValmeZo
Imports ValmeZo.Language

Public Class NodoCarpetaArchivo
    Inherits Nodo


    Public ReadOnly Carpeta As DirectoryInfo

    Private ReadOnly AbrirUbicacionCommand As New Comando(Literals.OpenLocation, Sub() Carpeta.AbrirUbicacion)

    Public Sub New(carpeta As DirectoryInfo)
        Me.Dropable = False
        Me.Carpeta = carpeta
        Icono = Recursos.BitmapImage("/Resources/img/16x16/folder_closed.png")
        Me.Texto = carpeta.Name
        ConstructorNodos = Function(o) If(TypeOf o Is DirectoryInfo, New NodoCarpetaArchivo(o), New NodoArchivoBase(o))
        ObtenedorHijos = AddressOf ChildrenGetter
        Comandos = {ActualizarCommand, AbrirUbicacionCommand}
    End Sub

    Public Overridable Function ChildrenGetter() As IEnumerable(Of Object)
        ' ShowHidden is true for entries with the Hidden attribute, and both filters negate it, so
        ' hidden folders and files are left out.
        Dim ShowHidden As Func(Of FileAttributes, Boolean) = Function(att) (att And FileAttributes.Hidden) = FileAttributes.Hidden
        Carpeta.Refresh()
        Dim directories = Carpeta.GetDirectories().Where(
            Function(d)
                Dim puedeAgregarCarpeta = Not ShowHidden(d.Attributes)
                Return puedeAgregarCarpeta
            End Function).Select(Function(d) CObj(d))
        ' Subfolders come first, then files sorted by extension; for example a.txt, b.csv, c.txt
        ' gives b.csv, a.txt, c.txt.
        Dim files = Carpeta.GetFiles().Where(Function(fi) Not ShowHidden(fi.Attributes)).OrderBy(Function(fi) fi.Extension).Select(Function(fi) CObj(fi))
        Return directories.Concat(files)
    End Function
End Class
