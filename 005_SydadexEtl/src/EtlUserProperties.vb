' Holds the ETL program's user settings: recent projects, replacements and an application
' configuration. They are stored in the file that ValmeZo.Files.CurrentAppConfiguration gives.
Imports ValmeZo
Imports Sydadex.Sql

<SDL("ETL USER PROPERTIES")>
<ObsoleteName("USER PROPERTIES")>
Public Class EtlUserProperties
	Inherits UserProperties(Of EtlRecentProject)
	
	''' <summary>
	''' Creates the configuration here so that a new instance always has one.
	''' </summary>
	Public Sub New()
		Configuration = New AppConfiguration
	End Sub
	
	<ObsoleteName("Variables")>
	Public Property Replacements As New List(Of Replacement)
	
	
	Public Property Configuration As AppConfiguration
	
	Protected Overrides ReadOnly Property FicheroSettings() As IO.FileInfo
		Get
			Return ValmeZo.Files.CurrentAppConfiguration
		End Get
	End Property
	
	''' <summary>
	''' Shadows the base Read so callers get the ETL type, read from the same file that
	''' FicheroSettings returns.
	''' </summary>
	Public Shared Shadows Function Read() As EtlUserProperties
		Return UserProperties(Of EtlRecentProject).Read(Of EtlUserProperties)(ValmeZo.Files.CurrentAppConfiguration)
	End Function		
End Class
