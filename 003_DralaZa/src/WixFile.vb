' Builds an in-memory tree of a folder for installer output. Each WixDirectory creates its folder
' if missing, wraps its files, recursively builds its subfolders, then flattens itself and all
' descendants into AllDirectories and AllFiles. Directory ids are kept unique through the model's
' shared IdsUtilizados set. Each WixFile derives its id from its path relative to the model's
' DirectoryInfo and picks up matching DocumentExtensions.
Imports System.IO
Imports ValmeZo
Imports Sydadex.Sql

<SDL("DocumentExtension")>
Public Class DocumentExtension

	Public Property ExecutableId As String
	Public Property Extension As String
	Public Property Description As String
	Public Property IconId As String

	Public ReadOnly Property Id As String
		Get
			' Spaces are removed after joining, so "My App" and ".txt" give "MyApp.txt".
			Return $"{ExecutableId}{Extension}".Replace(" ", String.Empty)
		End Get
	End Property
	Public ReadOnly Property HasIcon As Boolean
		Get
			Return IconId IsNot Nothing
		End Get
	End Property
End Class

Public Class WixDirectory

	Public Property Id As String
	Public Property Name As String
	Public ReadOnly Model As WixModel
	Public ReadOnly DirectoryInfo As DirectoryInfo
	Public ReadOnly Files As IEnumerable(Of WixFile)
	Public ReadOnly AllFiles As IEnumerable(Of WixFile)
	Public ReadOnly Directories As IEnumerable(Of WixDirectory)
	Public ReadOnly AllDirectories As IEnumerable(Of WixDirectory)

	Sub New(di As DirectoryInfo, model As WixModel)
		di.CreateIfNotExists
		Me.Model = model
		DirectoryInfo = di
		Files = DirectoryInfo.GetFiles.Select(Function(fi) New WixFile(fi, Me)).ToList
		Directories = DirectoryInfo.GetDirectories.Select(Function(d) New WixDirectory(d, model)).ToList
		' The Union stays lazy, with this directory first and then its descendants.
		AllDirectories = {Me}.Union(Directories.SelectMany(Function(d) d.AllDirectories))
		AllFiles = AllDirectories.SelectMany(Function(d) d.Files).ToList
		Id = DirectoryInfo.Name.Replace("-", "_").Replace(" ", "_")
		While model.IdsUtilizados.Contains(Id)
			Id += "_"
		End While
		model.IdsUtilizados.Add(Id)
		Name = DirectoryInfo.Name
	End Sub

End Class

Public Class WixFile

	Private ReadOnly FileInfo As FileInfo
	Public ReadOnly Id As String
	Public ReadOnly Hash As String
	Public ReadOnly Name As String
	Public ReadOnly Source As String
	Public ReadOnly IsExe As Boolean
	Private ReadOnly WixDirectory As WixDirectory
	Public ReadOnly DocumentExtensions As IEnumerable(Of DocumentExtension)
	Public ReadOnly HasDocumentExtensions As Boolean
	Public ReadOnly NeverOverwrite As String

	Sub New(fi As FileInfo, dir As WixDirectory)
		Me.WixDirectory = dir
		FileInfo = fi
		Id = Me.WixDirectory.Model.DirectoryInfo.PathRelativo(FileInfo).Replace("/", "_").Replace(" ", "_").Replace("\", "_").Replace("-", "_").Replace("!", "_")
		' The id keeps its first 36 and last 36 characters, so it is exactly 72 long. File ids are
		' not added to IdsUtilizados.
		If Id.Length > 72 Then
			Id = (Id.Left(36) + Id.Right(36))
		End If
		Hash = Id.MD5
		' Without model extensions, DocumentExtensions stays Nothing and HasDocumentExtensions
		' stays False.
		If dir.Model.DocumentExtensions IsNot Nothing Then
			DocumentExtensions = dir.Model.DocumentExtensions.Where(Function(dc) dc.ExecutableId.EsEquivalente(Id)).ToList
			HasDocumentExtensions = DocumentExtensions.Count > 0
		End If
		' "app.exe.deploy" becomes "app.exe", so IsExe is True.
		Name = FileInfo.Name.Replace(".deploy", String.Empty)
		Source = FileInfo.FullName
		IsExe = Path.GetExtension(Name).ToLowerInvariant = ".exe"
		' The lookup uses the unstripped name, such as "app.exe.deploy".
		NeverOverwrite = If(dir.Model.NotOverwriteFiles.Contains(FileInfo.Name), "yes", "no")
	End Sub

End Class
