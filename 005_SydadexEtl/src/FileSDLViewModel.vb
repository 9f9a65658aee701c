' View model for a job file that is edited as SDL and has a switchable SQL view. Before saving and
' before running, the SQL is rebuilt from the SDL object, but only while the SDL view is selected.
' Execute then strips the YAML header and runs the text through the project's interactive
' execution, using the active environment's variables.
Imports ValmeZo
Imports Sydadex.Sql
Imports DorsaVel
Imports Sydadex.Etl.View

Public Class FileSDLViewModel
	Inherits FileViewModel
	
	Private _SelectedView As SDLEditorViews = SDLEditorViews.SDL
	Public Property SelectedView As SDLEditorViews
		Get
			Return _SelectedView
		End Get
		Set(value As SDLEditorViews)
			_SelectedView = value
			RaisePropertyChanged("SelectedView")
		End Set
	End Property
	Private _Editor As FileEditorSDL
	
	Public Sub New(editor As FileEditorSDL, f As IO.FileInfo, app As App)
		MyBase.New(editor, f, app)
		_Editor = editor
	End Sub
	
	Protected Overrides Function Extensions() As IEnumerable(Of FileExtensions)
		Return {DefaultExtension()}
	End Function
	
	Protected Overrides Function DefaultExtension() As FileExtensions
		Return FileExtensions.job
	End Function
	
	Protected Overrides Function DefaultDirectory() As IO.DirectoryInfo
		Return Project.JobsDirectory
	End Function
	
	Protected Overrides Sub BeforeSave()
		UpdateSQLIfShould()
	End Sub
	
	Public Readonly Property ExecuteCommand As New Comando(AddressOf Execute)
	
	Private Sub Execute()
		UpdateSQLIfShould()
		Dim lines As String = Texto.RemoveYamlHeader
		' Through the ?. operator, Replacements is Nothing when no environment is active.
		Dim action As New ExecuteTelviZoCodeAction(lines, Nombre, Project.StrategiesFile) With {.Replacements = Project.EntornoActivo?.Variables}
		Project.ExecuteInteractive(action)
	End Sub
	
	Public Readonly Property ShowSQLCommand As New Comando(AddressOf ShowSQL)
	
	Private Sub ShowSQL()
		SelectedView = SDLEditorViews.SQL
	End Sub
	
	''' <summary>
	''' While the SQL view is selected, nothing is rebuilt from the SDL object.
	''' </summary>
	Private Sub UpdateSQLIfShould()
		If SelectedView = SDLEditorViews.SDL Then
			_Editor.SDLEditor.UpdateSQLFromSDLObject
		End If
	End Sub
	
End Class
