' Keeps a recently used ETL project as a folder. The recent-object and delete-reason overrides
' both work on the directory behind Location, and Initialize turns a stored file location into the
' folder that contains it.
Imports ValmeZo
Imports Sydadex.Sql

Public Class EtlRecentProject
	Inherits RecentFile
	Implements IEtlRecentProject, IInitialize
	
	Public Function DirectoryInfo() As IO.DirectoryInfo
		Return Location.Localizator.ToDirectoryInfo
	End Function
	
	''' <summary>
	''' When the folder exists, no Return runs, so the result is Nothing.
	''' </summary>
	Protected Overrides Function RazonesBorrar() As String
		If Not DirectoryInfo.Exists Then
			Return String.Format(Language.Literals.TheFolderParameterBetweenQuotesDoesNotExist, DirectoryInfo.FullName)
		End If
	End Function
	
	Protected Overrides Function ObjetoReciente() As Object
		Return DirectoryInfo()
	End Function
	
	Public Sub Initialize() Implements IInitialize.Initialize
		If TypeOf Location Is FileLocation Then
			' Example: a stored file location of C:\jobs\Sydadex.etlproj becomes the folder C:\jobs.
			Location = Location.Localizator.ToFileInfo.Directory.ToDirectoryLocation
		End If
	End Sub
	
End Class
