' Keeps an editor tab's text in sync with one file on disk. Setting FileInfo moves the pending
' backup, re-points a FileSystemWatcher and refreshes every command's CanExecute. Edits to Texto
' restart a 15-second DispatcherTimer that writes a hidden backup beside the file. Saving writes
' the text, deletes that backup and can rename the file to a name derived from its SQL or job
' content. The watcher only raises a flag, and the reload prompt waits until
' RevisarModificacionExterna is called.
Imports System.IO
Imports System.Windows

Imports ValmeZo
Imports ValmeZo.Language
Imports Sydadex.Sql
Imports DorsaVel



Namespace View
Partial Public Class FileViewModel
	Inherits TabViewModelBase

	''' <summary>
	''' Nothing while the tab holds text that has never been saved; every command below requires it
	''' to be set.
	''' </summary>
	Private _FileInfo As FileInfo
	Private _Texto As String
	Private _Modificado As Boolean
	Private _IsReadOnly As Boolean
	''' <summary>
	''' Only assigned for tabs without a real file, from the shared counter NumCreados, to number
	''' their temporary titles.
	''' </summary>
	Friend ReadOnly OrdenCreacion As Integer
	Protected ReadOnly _App As App
	Private _Project As Proyecto

	Public Property FileInfo As FileInfo
		Get
			Return _FileInfo
		End Get
		Set(value As FileInfo)
			' FileInfoBackup is derived from FileInfo, so the old backup path must be read before
			' the field changes; the existing backup is then renamed to the new path so unsaved
			' work follows the file.
			Dim oldBackup As FileInfo = FileInfoBackup
			_FileInfo = value
			RenameOldBackupFile(oldBackup)
			IniciarWatcher()
			RaiseFileInfoChanged()
		End Set
	End Property

	''' <summary>
	''' Unsaved tabs format TemporaryParameter with their creation order, so the third unnamed tab
	''' gets the number 3.
	''' </summary>
	Public Overrides ReadOnly Property Titulo As String
		Get
			If FileInfo Is Nothing Then
				Return String.Format(Literals.TemporaryParameter, OrdenCreacion)
			Else
				Return FileInfo.Name
			End If
		End Get
	End Property

	Public Overrides ReadOnly Property Nombre As String
		Get
			If FileInfo Is Nothing Then
				Return Titulo
			Else
				Return FileInfo.Name
			End If
		End Get
	End Property

	''' <summary>
	''' The CanExecute of these commands reads FileInfo, so each must be re-queried whenever it
	''' changes.
	''' </summary>
	Protected Overridable Sub RaiseFileInfoChanged()
		MyBase.RaisePropertyChanged("FileInfo")
		MyBase.RaisePropertyChanged("Titulo")
		MyBase.RaisePropertyChanged("Nombre")
		SoloLecturaCommand.RaiseCanExecuteChanged()
		CopiarNombreCompletoArchivoCommand.RaiseCanExecuteChanged()
		CopiarNombreArchivoCommand.RaiseCanExecuteChanged()
		CopiarRutaArchivoCommand.RaiseCanExecuteChanged()
		RecargarDesdeDiscoCommand.RaiseCanExecuteChanged()
		AbrirUbicacionCommand.RaiseCanExecuteChanged()
		OpenWithTextEditorCommand.RaiseCanExecuteChanged()
		GuardarComoCommand.RaiseCanExecuteChanged()
		RenombrarCommand.RaiseCanExecuteChanged()
		EliminarCommand.RaiseCanExecuteChanged()
	End Sub

	Public Property Texto As String
		Get
			Return _Texto
		End Get
		Set(value As String)
			_Texto = value
			MyBase.RaisePropertyChanged("Texto")
			' Starting the timer again restarts its countdown, so a backup is written only after
			' the text has stayed unchanged for 15 seconds.
			_BackupTimer.Interval = TimeSpan.FromSeconds(15)
			_BackupTimer.Start()
		End Set
	End Property

	Public Property Modificado As Boolean
		Get
			Return _Modificado
		End Get
		Set(value As Boolean)
			_Modificado = value
			MyBase.RaisePropertyChanged("Modificado")
			' OnModified refreshes the Reload and Rename commands, whose CanExecute depends on
			' this flag.
			OnModified()
		End Set
	End Property

	Public Property IsReadOnly As Boolean
		Get
			Return _IsReadOnly
		End Get
		Set(value As Boolean)
			_IsReadOnly = value
			MyBase.RaisePropertyChanged("IsReadOnly")
		End Set
	End Property

	Public Property CustomCommands As IEnumerable(Of Comando)

	Public ReadOnly Property Project As Proyecto
		Get
			Return _Project
		End Get
	End Property

	''' <summary>
	''' Handles three inputs: a temp file, which is treated as a recovered backup; an existing file,
	''' which is loaded; and no file or a missing one, which starts a numbered unsaved tab.
	''' </summary>
	Public Sub New(view As TabBase, f As FileInfo, app As App)
		MyBase.New(view)

		AddHandler view.PreviewClosing, AddressOf OnTabPreviewClosing
		_BackupTimer = New System.Windows.Threading.DispatcherTimer()
		AddHandler _BackupTimer.Tick, AddressOf OnBackupTimer_Tick

		_App = app
		_Project = app.Proyecto

		If f IsNot Nothing AndAlso f.Exists Then
			If f.IsTempFilename Then
				Texto = CoreModule.Try(Function() f.ReadAllText(), String.Empty)
				' The original path is the temp file's path with its last extension dropped, the
				' reverse of how FileInfoBackup is built.
				Dim ficheroOriginal As FileInfo = f.Directory.Combine(f.NameWithoutExtension)
				' Recovered text counts as modified unless the original still exists with
				' identical content.
				Modificado = Not ficheroOriginal.Exists OrElse Not ficheroOriginal.ReadAllText().EsIgualA(Texto)
				If Not ficheroOriginal.Exists Then
					NumCreados += 1
					OrdenCreacion = NumCreados
					' With no original, the recovered file is moved to this unsaved tab's own
					' backup path.
					RenameOldBackupFile(f)
				Else
					FileInfo = ficheroOriginal
				End If
			Else
				FileInfo = f
				' Loads the text and clears Modificado, which the Texto assignment alone would not
				' do.
				RecargarFichero()
			End If
		Else
			NumCreados += 1
			OrdenCreacion = NumCreados
		End If
		' Must run after the text is set, because DefaultFileInfo parses Texto.
		ComprobarTieneNombrePredeterminado()
	End Sub

	Protected Overrides Sub OnModified()
		MyBase.OnModified()
		RecargarDesdeDiscoCommand.RaiseCanExecuteChanged()
		RenombrarCommand.RaiseCanExecuteChanged()
	End Sub

	Protected Overridable Sub OnTabPreviewClosing(sender As TabBase, e As TabClosingEventArgs)
		' Cancel keeps the tab open, No closes it without saving, and Yes closes it only if
		' Guardar succeeds. A cancelled Save As dialog therefore also keeps the tab open.
		If Modificado AndAlso _TabBase.DebeGuardarse() Then
			Dim respuesta As QuestionResult = UserInteraction.PreguntaCancelable(String.Format(Literals.AskSaveChangesOfParameterBetweenQuotes, Titulo))
			If respuesta = QuestionResult.Cancel Then
				e.Cancel = True
				Return
			End If
			If respuesta = QuestionResult.No Then
				e.Cancel = False
				Return
			End If
			e.Cancel = Not Guardar()
		End If
	End Sub

	''' <summary>
	''' Watches only this file's name in its folder and only for last-write changes.
	''' </summary>
	Public Sub IniciarWatcher()
		If FileInfo IsNot Nothing Then
			_watcher.Path = FileInfo.DirectoryName
			_watcher.Filter = FileInfo.Name
			_watcher.NotifyFilter = IO.NotifyFilters.LastWrite
			_watcher.EnableRaisingEvents = True
		End If
	End Sub
	Public Sub FinalizarWatcher()
		_watcher.Dispose()
	End Sub
	Private WithEvents _watcher As New FileSystemWatcher
	Private Sub _watcher_Changed(sender As Object, e As Global.System.IO.FileSystemEventArgs) Handles _watcher.Changed
		Try
			' Events are paused while the handler runs. The Finally block turns them back on even
			' when the comparison throws, for example with FileInfo set to Nothing.
			_watcher.EnableRaisingEvents = False
			If e.FullPath.ToUpperInvariant = FileInfo.FullName.ToUpperInvariant Then
				' Only a flag is set here, because this event arrives off the UI thread. The
				' dialog is shown later by RevisarModificacionExterna.
				ModificadoExternamente = True
			End If
		Catch ex As Exception
			Return
		Finally
			_watcher.EnableRaisingEvents = True
		End Try
	End Sub
	Private Sub Watcher_Disposed(sender As Object, e As EventArgs) Handles _watcher.Disposed
		_watcher.EnableRaisingEvents = False
		_watcher = Nothing
	End Sub
	Private ModificadoExternamente As Boolean
	Public Sub RevisarModificacionExterna()
		If ModificadoExternamente Then
			' The flag is cleared before prompting, so several writes since the last check produce
			' one question. The tab is selected so the user sees which file is meant.
			ModificadoExternamente = False
			_TabBase.IsSelected = True
			If MessageBox.Show(String.Format(Literals.TheFileParameterBetweenQuotesHasBeenModifiedFromAnotherApplicationAskWantReloadFile, FileInfo.Name), FileInfo.FullName, MessageBoxButton.YesNo) = MessageBoxResult.Yes Then
				RecargarFichero()
			End If
		End If
	End Sub
	''' <summary>
	''' If the read fails, the error is shown and the text becomes empty, yet Modificado is still
	''' cleared.
	''' </summary>
	Public Overridable Sub RecargarFichero()
		Dim txt As String = String.Empty
		If FileInfo IsNot Nothing Then
			Try
				txt = FileInfo.ReadAllText
			Catch ex As Exception
				UserInteraction.Box(ex)
			End Try
		End If
		Me.Texto = txt
		Modificado = False
	End Sub

	Public Property SoloLecturaCommand As New Comando(Sub() CambiarSoloLectura())
	Public Property CopiarNombreCompletoArchivoCommand As New Comando(Literals.CopyFileFullPath, Sub() FileInfo.CopyFullPath(), Function() FileInfo IsNot Nothing)
	Public Property CopiarNombreArchivoCommand As New Comando(Literals.CopyFileName, Sub() FileInfo.CopyFileName(), Function() FileInfo IsNot Nothing)
	Public Property CopiarRutaArchivoCommand As New Comando(Literals.CopyFolderPath, Sub() FileInfo.CopyDirectoryPath(), Function() FileInfo IsNot Nothing)
	''' <summary>
	''' Reloading is offered only when there are unsaved changes to discard. Renaming below requires
	''' the opposite, because Renombrar saves the current text to the new path.
	''' </summary>
	Public Property RecargarDesdeDiscoCommand As New Comando(Literals.ReloadFromDisc, Sub() RecargarDesdeDisco(), Function() FileInfo IsNot Nothing AndAlso Modificado)
	Public Property AbrirUbicacionCommand As New Comando(Literals.OpenFileLocation, Sub() FileInfo.AbrirUbicacion(), Function() FileInfo IsNot Nothing)
	Public Property OpenWithTextEditorCommand As New Comando(Literals.OpenInTextEditor, Sub() FileInfo.OpenWithTextEditor(), Function() FileInfo IsNot Nothing)
	Public Property GuardarComoCommand As New Comando(Literals.SaveAs, Sub() GuardarComo(), Function() FileInfo IsNot Nothing)
	Public Property RenombrarCommand As New Comando(Literals.Rename, Sub() Renombrar(), Function() FileInfo IsNot Nothing AndAlso Not Modificado)
	''' <summary>
	''' Auto-rename applies only to files whose extension matches this view model's default.
	''' </summary>
	Public Property AutoRenombrarCommand As New Comando(Literals.AutoRename, Sub() AutoRenombrar(), Function() FileInfo IsNot Nothing AndAlso FileInfo.FileExtension = DefaultExtension())
	Public Property EliminarCommand As New Comando(Literals.Delete, Sub() Eliminar(), Function() FileInfo IsNot Nothing)

	''' <summary>
	''' True when the current path equals the name derived from the content; SaveWithoutAsk then
	''' keeps the file name following the content.
	''' </summary>
	Private TieneNombrePredeterminado As Boolean
	Private Sub RecargarDesdeDisco()
		If UserInteraction.Question(Literals.AskEnsureWantReloadFileAndLoseChanges) Then
			RecargarFichero()
		End If
	End Sub
	Private Sub CambiarSoloLectura()
		' Turning read-only on is refused while changes are pending, since a read-only file cannot
		' be saved. Turning it off is always allowed.
		If Not IsReadOnly AndAlso Modificado Then
			UserInteraction.Box(Literals.YoMustSaveChangesBeforeSettingThisFileOnReadonlyMode)
		Else
			IsReadOnly = Not IsReadOnly
		End If
	End Sub
	Private Function ShouldIncludeFileInProject() As Boolean
		Return FileInfo.FileExtension = FileExtensions.sql
	End Function
	''' <summary>
	''' Only a first save of a new file goes through Save As. Of those, only .sql files are added to
	''' the project.
	''' </summary>
	Public Overrides Function Guardar() As Boolean
		If FileInfo IsNot Nothing Then
			Return GuardarCambiosSinPreguntar()
		Else
			Dim saved As Boolean = GuardarComo()
			If saved AndAlso ShouldIncludeFileInProject() Then
				Project.IncludeFile(FileInfo)
			End If
			Return saved
		End If
	End Function

	Protected Overridable Function Extensions() As IEnumerable(Of FileExtensions)
		Return MainViewModel.EtlExtensions
	End Function
	Protected Overridable Function DefaultExtension() As FileExtensions
		Return FileExtensions.sql
	End Function
	Protected Overridable Function DefaultDirectory() As DirectoryInfo
		Return Project.Carpeta.CombineDirectory("My Files")
	End Function
	Protected Function CoalesceDefaultDirectory() As DirectoryInfo
		' A DefaultDirectory of Nothing makes the nullable condition false, so the project folder
		' is used.
		Return If(DefaultDirectory()?.Exists, DefaultDirectory(), Project.Carpeta)
	End Function
	''' <summary>
	''' An existing file proposes its own name and folder. A new file proposes the name and
	''' extension derived from its content, inside the default directory.
	''' </summary>
	Private Function DialogoGuardar() As FileInfo
		Dim op As New SaveFileDialogOptions With {
				.Extensions = Extensions(),
				.DefaultExtension = DefaultExtension()
		}
		If FileInfo IsNot Nothing Then
			op.DefaultFileName = FileInfo.Name
			op.InitialDirectory = FileInfo.Directory
		ElseIf Project IsNot Nothing Then
			Dim archivoPredeterminado As FileInfo = DefaultFileInfo()
			op.DefaultFileName = archivoPredeterminado?.Name
			op.InitialDirectory = CoalesceDefaultDirectory()
			If archivoPredeterminado IsNot Nothing Then
				op.DefaultExtension = archivoPredeterminado.FileExtension
			End If
		End If
		Return SaveFileDialog.SelectFile(op)
	End Function
	Public Function GuardarComo() As Boolean
		Dim fic As FileInfo = DialogoGuardar()
		If fic IsNot Nothing Then
			' FileInfo is reassigned before writing, so the backup and the watcher already point
			' at the chosen path.
			FileInfo = fic
			Return SaveWithoutAsk(True)
		Else
			Return False
		End If
	End Function
	Protected Overridable Sub BeforeSave()

	End Sub
	Protected Overridable Sub AfterSave(fileInfoHasChanged As Boolean)

	End Sub
	''' <summary>A file in read-only mode is never written.</summary>
	Private Function PermitirGuardar() As Boolean
		Return Not IsReadOnly
	End Function
	Private Function SaveWithoutAsk(fileInfoHasChanged As Boolean) As Boolean
		' BeforeSave runs even when the file is read-only and nothing is written.
		BeforeSave()
		If PermitirGuardar() Then
			Dim good As Boolean = False
			' Captured before the write, while FileInfo still has the name the flag was computed
			' for.
			Dim archivoPredeterminado As FileInfo = DefaultFileInfo()
			Try
				' The watcher is paused so this write is not reported as an external change. The
				' backup timer is stopped and the backup deleted only after the write succeeds.
				_watcher.EnableRaisingEvents = False
				FileInfo.TryGuardarFicheroDeTexto(Texto)
				_BackupTimer.Stop()
				Modificado = False
				good = True
				DeleteFileBackup()
			Catch ex As Exception
				UserInteraction.Box(ex)
			Finally
				_watcher.EnableRaisingEvents = True
			End Try
			' Example: Customers.sql was named after its CREATE, and the text now creates Orders.
			' Saving renames it to Orders in the same folder unless a file with that name already
			' exists.
			If TieneNombrePredeterminado AndAlso archivoPredeterminado IsNot Nothing AndAlso FileInfo.FullName <> archivoPredeterminado.FullName Then
				If archivoPredeterminado.Exists Then
					UserInteraction.Box(String.Format(Literals.ItIsNotPossibleToAutomaticallyRenameThisFileAnotherFileCalledParameterBetweenParenthesesAlreadyExists, archivoPredeterminado.Name))
				Else
					' Renombrar saves again through this method. It clears
					' TieneNombrePredeterminado first, so this branch is not re-entered.
					Renombrar(archivoPredeterminado)
				End If
			End If
			ComprobarTieneNombrePredeterminado()
			If good Then
				AfterSave(fileInfoHasChanged)
			End If
			Return good
		Else
			Return False
		End If
	End Function
	Public Function GuardarCambiosSinPreguntar() As Boolean
		Return SaveWithoutAsk(False)
	End Function
	Public Sub Renombrar()
		Renombrar(DialogoGuardar())
	End Sub
	''' <summary>
	''' A Nothing argument, such as a cancelled dialog, does nothing.
	''' </summary>
	Private Sub Renombrar(newFileInfo As FileInfo)
		If newFileInfo IsNot Nothing Then
			Dim oldFi As FileInfo = FileInfo
			' The project entry is looked up by the old path, before FileInfo is replaced.
			Dim archivoProyecto As SydadexFile = Project.BuscarFile(oldFi)
			FileInfo = newFileInfo
			TieneNombrePredeterminado = False
			GuardarCambiosSinPreguntar()

			If FileInfo.FullName <> oldFi.FullName Then
				' The old file is deleted only once the new one exists, so a failed write never
				' loses both copies.
				If FileInfo.ExistsNow Then
					oldFi.DeleteIfExists(Nothing)
				End If
				If archivoProyecto IsNot Nothing Then
					archivoProyecto.FilePath = Project.Carpeta.RelativePath(FileInfo)
				End If
				Project?.RaiseProjectFilesChanged()
			End If
		End If
	End Sub
	Private Function TryGetStatements() As IEnumerable(Of IStatement)
		' A parse failure yields Nothing, which callers turn into an empty sequence.
		Return CoreModule.Try(Of IEnumerable(Of IStatement))(Function() Texto.ToStatements(Project.StrategiesFile), Nothing)
	End Function
	Private Function SingleLoadStatement() As IEtlStatement
		Dim statements As IEnumerable(Of IStatement) = TryGetStatements().EmptyIfNull()
		' Only text made of exactly one statement, and that statement an ETL statement, counts as
		' a single load.
		If statements.Count = 1 Then
			Return statements.Single.TryCast(Of IEtlStatement)()
		Else
			Return Nothing
		End If
	End Function
	''' <summary>The first CREATE statement of the text (any kind of CREATE), Nothing when there is none.</summary>
	Private Function FirstCreate() As IStatement
		Return TryGetStatements().EmptyIfNull().FirstOrDefault(Function(st) st.Type.ToString().StartsWith("Create", StringComparison.OrdinalIgnoreCase))
	End Function
	Protected Overridable Function DefaultFileInfo() As FileInfo
		' The derived name goes in the file's own folder, or in the project folder for unsaved
		' text.
		Dim relativeDirectory As DirectoryInfo = If(Me.FileInfo Is Nothing, Project.Carpeta, Me.FileInfo.Directory)
		TryGetStatements()
		Dim primerCreate As IStatement = FirstCreate()
		Dim singleLoad As IEtlStatement = SingleLoadStatement()
		Dim fileName As String = Nothing
		Dim extension As FileExtensions = DefaultExtension()
		' Text with no CREATE and no single ETL statement is read as a serialized EngineAction
		' saved as a job. Its ToString gives the name, or Nothing when it is empty or
		' deserializing fails.
		If primerCreate Is Nothing And singleLoad Is Nothing Then
			extension = FileExtensions.job
			Dim accion As EngineAction = Texto.TrySydadexDeserialize(Of EngineAction)()
			fileName = accion?.ToString.NullIfEmpty
		ElseIf primerCreate IsNot Nothing Then
			' A CREATE takes precedence over a load statement. For example, a main identifier of
			' dbo.Customers gives dbo.Customers with the default extension. An auto-named
			' procedure uses its body table name instead.
			fileName = primerCreate.MainIdentifier.FullName
			Dim proc As ICreateProcedure = primerCreate.TryCast(Of ICreateProcedure)()
			If (proc?.Autonamed).ByDefaultFalse() Then
				fileName = proc.BodyTableName
			End If
		ElseIf singleLoad IsNot Nothing Then
			fileName = singleLoad.MainIdentifier.FullName
		End If
		If fileName IsNot Nothing Then
			' Assigning to the function name sets its return value.
			DefaultFileInfo = relativeDirectory.Combine(fileName, extension)
		Else
			DefaultFileInfo = Nothing
		End If
	End Function
	Private Function EsDefaultFile() As Boolean
		If FileInfo Is Nothing Then
			Return False
		Else
			Dim fic As FileInfo = DefaultFileInfo()
			' Compares full paths, so a file with the derived name in another folder does not
			' count.
			Return fic IsNot Nothing AndAlso fic.FullName = FileInfo.FullName
		End If
	End Function
	Protected Sub ComprobarTieneNombrePredeterminado()
		TieneNombrePredeterminado = EsDefaultFile()
	End Sub

	Private Sub AutoRenombrar()
		' Starts as the "no default name" error, which is what gets shown when DefaultFileInfo
		' returns Nothing.
		Dim det As New ExecutionResult(Literals.TelviZoCannotDetermineADefaultNameForThisFile, ExecutionResultType.Error)
		Dim fi As FileInfo = DefaultFileInfo()
		If fi IsNot Nothing Then
			' Same folder by construction, so comparing names is enough.
			If fi.Name = FileInfo.Name Then
				det.Message = Literals.TheFileNameAlreadyMatchesTheDefaultName
				det.ResultType = ExecutionResultType.Warning
			ElseIf fi.Exists Then
				det.Message = String.Format(Literals.CannotRenameFileBecauseAnotherFileNamedParameterBetweenQuotesAlreadyExists, fi.Name)
				det.ResultType = ExecutionResultType.Error
			ElseIf UserInteraction.Question(String.Format(Literals.AskWantRenameThisFileToParameter, fi.Name)) Then
				Try
					Renombrar(fi)
				Catch ex As Exception
					det.Message = String.Format(Literals.ThereWasAnErrorRenamingTheFileColonParameter, ex.Message)
					det.ResultType = ExecutionResultType.Error
					' A failed rename jumps to the message box with the error, while a successful
					' rename or declining the question returns silently.
					GoTo noa
				End Try
				Return
			Else
				Return
			End If
		End If
noa:
		UserInteraction.Box(det)
	End Sub
	Public Sub Eliminar()
		' The user may decline, so existence is re-read from disk. The tab closes only when the
		' file is really gone.
		FileInfo.EliminarArchivoPidiendoConfirmacion()
		FileInfo.Refresh()
		If Not FileInfo.Exists Then
			FileInfo = Nothing
			_TabBase.Cerrar()
		End If
	End Sub
	Public Overrides Sub ClearResources()
		MyBase.ClearResources()
		TryCast(_TabBase, FileEditorBase)?.ClearResources()
		FinalizarWatcher()
		RemoveHandler _TabBase.PreviewClosing, AddressOf OnTabPreviewClosing
		_BackupTimer.Stop()
		RemoveHandler _BackupTimer.Tick, AddressOf OnBackupTimer_Tick
		' The backup is kept when the application is crashing, so unsaved text survives for
		' recovery.
		If Not SydadexApplication.Current.IsCrashing Then
			DeleteFileBackup()
		End If
	End Sub
	Private Sub RenameOldBackupFile(oldBackupFile As FileInfo)
		' Nothing happens when there is no backup, or when the old and new backup paths are the
		' same file.
		If oldBackupFile IsNot Nothing AndAlso oldBackupFile.ExistsNow AndAlso Not oldBackupFile.IsSameFile(FileInfoBackup) Then
			CoreModule.Try(Sub() oldBackupFile.Renombrar(FileInfoBackup))
		End If
	End Sub
	Private Sub DeleteFileBackup()
		CoreModule.Try(Sub() FileInfoBackup.DeleteIfExists(Nothing))
	End Sub
	Private Async Sub OnBackupTimer_Tick(sender As Object, e As EventArgs)
		' One-shot: the timer stops itself. The write runs on a pool thread so the UI is not
		' blocked.
		_BackupTimer.Stop()
		Await Task.Run(Sub()
					SaveBackup()
				End Sub)
	End Sub
	Private _BackupTimer As System.Windows.Threading.DispatcherTimer
	Public Shared ReadOnly BackupFileExtension As FileExtensions = FileExtensions.tmp
	Private ReadOnly Property FileInfoBackup As FileInfo
		Get
			If FileInfo IsNot Nothing Then
				' The full name, extension included, is combined with the tmp extension.
				Return FileInfo.Directory.Combine(FileInfo.Name, BackupFileExtension)
			Else
				' Unsaved tabs use their title with the default extension in the default
				' directory, so each numbered tab gets its own backup.
				Dim fi As FileInfo = CoalesceDefaultDirectory().Combine(Nombre, DefaultExtension())
				Return fi.Directory.Combine(fi.Name, BackupFileExtension)
			End If
		End Get
	End Property
	Friend Sub SaveBackup()
		If Modificado Then
			Try
				FileInfoBackup.CreateOrUpdate(Texto)
				' Backups are hidden files. Any failure goes to ExcepcionSilenciosa instead of
				' interrupting the user.
				FileInfoBackup.Attributes = FileInfoBackup.Attributes Or FileAttributes.Hidden
			Catch ex As Exception
				ex.ExcepcionSilenciosa
			End Try
		End If
	End Sub
	Friend Sub SaveBackupIfPending()
		' A running timer means edits have not been backed up yet, so the backup is written now,
		' on the calling thread.
		If _BackupTimer.IsEnabled Then
			_BackupTimer.Stop()
			SaveBackup()
		End If
	End Sub
	Public Overrides Function ToString() As String
		Return $"{MyBase.ToString()}: {Titulo}"
	End Function
	''' <summary>
	''' Shared by every instance; nothing here resets it, so numbers keep increasing for the life of
	''' the process.
	''' </summary>
	Private Shared NumCreados As Integer = 0
End Class
End Namespace
