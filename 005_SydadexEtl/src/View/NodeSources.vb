' Tree nodes that show where each project source is referenced: a folder lists the source names
' alphabetically, each source lists the files referring to it, and each file lists its select
' statements that mention that source. Children are built from lambdas stored at construction, and
' the folder can also copy all source names to the clipboard.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel

Namespace View

Public Class NodeSources
	Inherits NodoCarpeta
	Private ReadOnly Project As Proyecto
	Private ReadOnly CopyAllNamesCommand As Comando = New Comando(ValmeZo.Language.Literals.CopyAllTablesNames, Sub(ByVal o) Copy())

	''' <summary>
	''' Shared setup for the public constructor, which chains to it before setting the project.
	''' </summary>
	Private Sub New()
		Texto = ValmeZo.Language.Literals.Sources
		Comandos = {CopyAllNamesCommand, ActualizarCommand}
		' Children are already nodes, so the constructor only casts them.
		ConstructorNodos = Function(nodo) CType(nodo, Nodo)
	End Sub

	Public Sub New(p As Proyecto)
		Me.New()
		Project = p
		' Names are sorted in the query, so the tree and the copied list use the same order.
		ObtenedorHijos = Function() From sourceName In Project.Origenes Order By sourceName Select New NodeSource(p, sourceName)
	End Sub

	Private Sub Copy()
		Dim orderedSources = From s In Project.Origenes Order By s
		' The clipboard text puts one name per line, separated by CR LF.
		SystemClipboard.Copy(String.Join(vbCrLf, orderedSources))
	End Sub
End Class

Public Class NodeSource
	Inherits Nodo
	Private ReadOnly Nombre As String
	Public Sub New(project As Proyecto, name As String)
		Texto = name
		Nombre = name
		Icono = ImagenesArbol.IcoTabla
		ObtenedorHijos = Function() project.GetFilesWithReferenceTo(name)
		' The delegate is cast to Func(Of Object, Nodo) so that it matches the property's type;
		' the source name is passed down so that the file node can filter its statements.
		ConstructorNodos = DirectCast(Function(sydadexFile) New NodeFileWithSource(sydadexFile, name), Func(Of Object, Nodo))
	End Sub
End Class

Public Class NodeFileWithSource
	Inherits NodoCarpeta
	Private ReadOnly Nombre As String
	Public Sub New(sydadexFile As SydadexFile, name As String)
		Texto = sydadexFile.FileInfo.Name
		Nombre = name
		Icono = sydadexFile.Icon
		' Only the selects whose text refers to this source become children, and they are read
		' automatically.
		ObtenedorHijos = Function() sydadexFile.Selects.Where(Function(s) s.ContieneReferenciaA(name))
		ConstructorNodos = Function(n As Object) New NodeSentenceSelect(n)
		AutoLeerHijos = True
	End Sub

End Class

Public Class NodeSentenceSelect
	Inherits NodoStatementInfo
	Public Sub New(sel As SelectStatementInfo)
		MyBase.New(sel)
		' The label is just the first line of the statement; FirstOrDefault gives Nothing when
		' there are no lines.
		Texto = sel.Instruccion.ToString.Lines.FirstOrDefault
		Icono = Recursos.BitmapImage("/Resources/img/16x16/flash.png")
	End Sub
End Class

End Namespace
