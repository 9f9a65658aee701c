' A WPF control that reports the state of application updates and lets the user download the
' newest release, or run the external updater by hand. The static constructor gives the type a
' template from a XAML resource dictionary, and OnApplyTemplate finds the text block that progress
' messages go to. Each control creates a nested view model that keeps a reference back to it. The
' view model exposes status text and flags worked out from the entry assembly, the last published
' release and the local folder, plus two commands. UpdateNow downloads and unzips on a worker
' task, sends progress back through the control's dispatcher, and toggles IsUpdating so that
' bindings refresh and the command is disabled while it runs.
Imports System.IO
Imports System.Text
Imports System.Windows
Imports System.Windows.Controls
Imports ValmeZo
Imports Crono.Sql

Namespace Controls
''' <summary>
''' Muestra información de las actualizaciones
''' </summary>
Public Class ControlUpdates
    Inherits Control
    ''' <summary>
    ''' Runs once, before the first instance is built, and replaces the default Template for the
    ''' type with the entry keyed by this type in the loaded dictionary, so every instance gets that
    ''' look without a style.
    ''' </summary>
    Shared Sub New()
        Dim Templates As New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ControlUpdatesTemplate.xaml", UriKind.Absolute)}
        TemplateProperty.OverrideMetadata(GetType(ControlUpdates), New FrameworkPropertyMetadata(Templates(GetType(ControlUpdates))))
    End Sub
    Public Sub New()
        MyBase.New()
        ' The view model is built in the constructor, so it exists before the template is applied;
        ' it receives this control so it can use its Dispatcher and WriteUpdateText.
        _UpdatesViewModel = New ControlUpdateViewModel(Me)
    End Sub
    ''' <summary>
    ''' Registered without metadata, so the default value is False.
    ''' </summary>
    Public Shared ReadOnly AutoUpdateProperty As DependencyProperty = DependencyProperty.Register("AutoUpdate", GetType(Boolean), GetType(ControlUpdates))
    Public Property AutoUpdate As Boolean
        Get
            Return GetValue(AutoUpdateProperty)
        End Get
        Set(ByVal value As Boolean)
            SetValue(AutoUpdateProperty, value)
        End Set
    End Property

    Private _UpdatesViewModel As ControlUpdateViewModel
    Public ReadOnly Property UpdatesViewModel As ControlUpdateViewModel
        Get
            Return _UpdatesViewModel
        End Get
    End Property

    Private _TextBlockUpdate As TextBlock
    ''' <summary>
    ''' _TextBlockUpdate stays Nothing until this runs, and WriteUpdateText and the error handler in
    ''' UpdateNow both dereference it, so the template must be applied before any update text is
    ''' written.
    ''' </summary>
    Public Overrides Sub OnApplyTemplate()

        MyBase.OnApplyTemplate()

        ' Enlazar controles importantes
        ' ========================================================================================================================================
        _TextBlockUpdate = ExtensionesDeControl.FindTemplateElement(Of TextBlock)(Me, "PART_TextBlockUpdate")
        ' ========================================================================================================================================

    End Sub

#Region "Descargar la última actualización"
    ''' <summary>
    ''' Cada vez que se descarga un tramo del archivo
    ''' </summary>
    Private Sub OnDownloadUpdateProgressChanged(e As NugetDownloadProgress)

        ' Pressing Esc during a progress callback marks the download as cancelled by the user and
        ' skips the text refresh for that chunk.
        If Device.IsEscKeyDown Then
            e.UserCancelled = True
            Return
        End If

        ' The percentage is formatted with "P0", so a fraction of 0.5 shows as 50 percent with no
        ' decimals, next to the display string of the version being downloaded.
        Dim text As String = String.Format(ValmeZo.Language.Literals.DownloadingUpdateParameterParenthesesParameter, e.LastVersionAvailable.DisplayString, e.Percentage.ToString("P0"))
        WriteUpdateText(text)
    End Sub

    Private Sub WriteUpdateText(text As String)
        ' Progress and status calls come from the worker task, so the text is set through
        ' Dispatcher.Invoke, which waits until the UI thread has applied it.
        Dispatcher.Invoke(Sub()
                              _TextBlockUpdate.Text = text
                          End Sub)
    End Sub

#End Region

    Public Class ControlUpdateViewModel
        Inherits Model.NotifyPropertyChanged
        Private _IsUpdating As Boolean
        Public Property IsUpdating As Boolean
            Get
                Return _IsUpdating
            End Get
            Set(value As Boolean)
                ' The field is stored first and the notifications are then sent on the UI thread,
                ' because the setter is also called from the worker task. When updating ends, the
                ' status, IsUpdated and button flags are raised again, since the download may have
                ' changed what the local folder holds.
                _IsUpdating = value
                Control.Dispatcher.Invoke(Sub()
                                              RaisePropertyChanged()
                                              UpdateNowCommand.RaiseCanExecuteChanged()
                                              If value = False Then
                                                  RaisePropertyChanged(NameOf(UpdateStatus))
                                                  RaisePropertyChanged(NameOf(IsUpdated))
                                                  RaisePropertyChanged(NameOf(ShowUpdateButton))
                                              End If
                                          End Sub)
            End Set
        End Property


        ''' <summary>
        ''' Cuando falta poco para que el producto deje de actualizarse
        ''' </summary>
        Public ReadOnly Property IsExpirationDateClose As Boolean
            Get
                ' A locally modified update info is always reported as close to expiring, whatever
                ' the real date.
                If EntryAssembly.IsUpdateInfoLocallyModified Then Return True
                Return AutomaticUpdates.CurrentVersionIsAlmostExpired
            End Get
        End Property

        ''' <summary>
        ''' A partir de qué fecha no se pueden instalar actualizaciones
        ''' </summary>
        Public ReadOnly Property VersionExpirationDate As Date
            Get
                Return EntryAssembly.VersionExpirationDate
            End Get
        End Property


        Private _LastRelease As ReleaseItem
        Public ReadOnly Property LastRelease As ReleaseItem
            Get
                ' A successful lookup is cached, but a Nothing result is not, so each read retries
                ' the lookup until a release is found.
                If _LastRelease Is Nothing Then
                    _LastRelease = AutomaticUpdates.TryGetLastReleaseItem(Nothing)
                End If
                Return _LastRelease
            End Get
        End Property

        Private _UpdateInfo As UpdateInfo
        Public ReadOnly Property UpdateInfo As Common.UpdateInfo
            Get
                ' Cached on the first read that returns a value, like LastRelease.
                If _UpdateInfo Is Nothing Then
                    _UpdateInfo = Common.CommonResources.UpdateInfo
                End If
                Return _UpdateInfo
            End Get
        End Property

        Public ReadOnly Property UpdateStatus As String
            Get

                Dim Product As String = EntryAssembly.Product.DescriptionAttribute()
                Dim LastVersion As Version = LastRelease?.SystemVersion()

                ' The branches are checked in order and the first match wins. For example, when
                ' the last release equals the current version, "is updated" is returned even if
                ' AutoUpdate is on. With current 2.1 and last 2.0, the higher-version message is
                ' returned. A local folder whose last version equals the release gives the
                ' already-downloaded message.
                If Not IsSquirrelRelease Then
                    'No hay actualizaciones automáticas
                    Return String.Format(ValmeZo.Language.Literals.ParameterWillNotUpdateAutomatically, Product)

                ElseIf Files.UpdateExe Is Nothing Or EntryAssembly.CurrentVersion Is Nothing Then
                    ' Both messages are joined with one space: the installation problem first,
                    ' then the notice that the product will not update automatically.
                    Return $"{ValmeZo.Language.Literals.ThereIsAProblemInYourInstallation} {String.Format(ValmeZo.Language.Literals.ParameterWillNotUpdateAutomatically, Product)}"

                ElseIf LastVersion Is Nothing Then
                    'No se ha podido detectar si está actualizado
                    Return String.Format(ValmeZo.Language.Literals.CouldNotCheckIfAnUpdateOfParameterIsAvailableAtThisTime, Product)

                ElseIf LastVersion.IsEqualVersion(EntryAssembly.CurrentVersion) Then
                    'Está actualizado
                    Return String.Format(ValmeZo.Language.Literals.ParameterIsUpdated, Product)

                ElseIf EntryAssembly.CurrentVersion.IsGreaterThan(LastVersion) Then
                    'Está usando una version superior a la actual
                    Return ValmeZo.Language.Literals.YouAreUsingAVersionHigherThanTheRecommendedVersion

                ElseIf CronoDirectories.SquirrelRoot?.LastVersion().IsEqualVersion(LastVersion) Then
                    'Ya se ha descargado y los archivos están en la carpeta squirrel
                    Return String.Format(ValmeZo.Language.Literals.UpdateAlreadyDownloadedCloseAndReopenParameterToApplyChanges, Product)

                ElseIf Config.Common.AutoUpdate Then
                    'La actualización puede tardar. El programa debe quedar abierto    
                    Return String.Format(ValmeZo.Language.Literals.TheUpdateWillBeInstalledThenextTimeYouStartParameter, Product)

                Else
                    'Está desactualizado
                    Return ValmeZo.Language.Literals.ThereIsAnUpdateAvailable

                End If
            End Get
        End Property 'UpdateStatus

        Public ReadOnly Property ShowUpdateButton As Boolean
            Get
                ' The button shows only when a release is known, the local folder reports a
                ' version, and the two differ. A missing folder, or one with no version, hides it.
                Dim LastVersion As Version = CronoDirectories.SquirrelRoot?.LastVersion()
                Return (LastRelease IsNot Nothing) AndAlso (LastVersion IsNot Nothing) AndAlso (Not LastVersion.IsEqualVersion(LastRelease.SystemVersion))
            End Get
        End Property

        Public ReadOnly Property IsSquirrelRelease As Boolean
            Get
                Return EntryAssembly.IsSquirrelRelease
            End Get
        End Property

        Public ReadOnly Property IsUpdated As Boolean
            Get
                Dim CurrentVersion As Version = EntryAssembly.CurrentVersion
                Dim LastVersion As Version = LastRelease?.SystemVersion
                ' When the latest release cannot be found, the product counts as up to date, so an
                ' unknown state never reads as outdated.
                If LastVersion Is Nothing Then Return True
                If CurrentVersion.IsEqualVersion(LastVersion) Then Return True
                Return False
            End Get
        End Property

        Private ReadOnly Control As ControlUpdates
        Public Sub New(control As ControlUpdates)
            Me.Control = control
        End Sub
        ''' <summary>
        ''' CanExecute is Not IsUpdating, and the IsUpdating setter raises CanExecuteChanged, so
        ''' bound buttons are disabled during a download and enabled again afterwards.
        ''' </summary>
        Private _UpdateNowCommand As New Comando(Sub() UpdateNow, Function() (Not IsUpdating))
        Public ReadOnly Property UpdateNowCommand As Comando
            Get
                Return _UpdateNowCommand
            End Get
        End Property

        ''' <summary>
        ''' Comienza la actualización
        ''' </summary>
        Private Sub UpdateNow()

            Dim StartAction As Action =
                Sub()

                    ' Set inside the task, not before Task.Run, so the command is disabled on the
                    ' worker thread through the marshalled setter.
                    IsUpdating = True

                    Try
                        Dim action As New Action(Of DownloadProgress)(AddressOf Control.OnDownloadUpdateProgressChanged)
                        Dim downloadProgress As New NugetDownloadProgress(action)

                        ' The log goes into the local update folder and starts with the detected
                        ' version and the current assembly description.
                        downloadProgress.LogFile = CronoDirectories.SquirrelRoot.Combine("update-log.txt")
                        downloadProgress.LastVersionAvailable = LastRelease.SystemVersion

                        downloadProgress.WriteLog(String.Format(ValmeZo.Language.Literals.UpdateDetectedColonParameter, downloadProgress.LastVersionAvailable.DisplayString))
                        downloadProgress.WriteLog(String.Format(ValmeZo.Language.Literals.CurrentVersionColonParameter, EntryAssembly.LongDescription))

                        ' Order matters: the package is downloaded to a temporary file first, then
                        ' unpacked using the same release and progress object. The status text is
                        ' updated between steps.
                        Dim ZipFile As FileInfo = AutomaticUpdates.DownloadNugetToTempDirectory(LastRelease, downloadProgress)
                        Control.WriteUpdateText(ValmeZo.Language.Literals.UnzippingFilesElipsis)
                        AutomaticUpdates.UnzipNuget(ZipFile, LastRelease, downloadProgress)
                        Control.WriteUpdateText(ValmeZo.Language.Literals.ItIsAlmostDone)
                        ' A short pause keeps "almost done" visible before the final message
                        ' replaces it.
                        System.Threading.Thread.Sleep(500)

                        Control.WriteUpdateText(ValmeZo.Language.Literals.TheApplicationIsUpdated)

                    Catch ex As Exception
                        ' Any failure in download or unzip is shown both as a message box and in
                        ' the text block, on the UI thread.
                        Control.Dispatcher.Invoke(Sub()
                                                      UserInteraction.Box(ex)
                                                      Control._TextBlockUpdate.Text = ex.Message
                                                  End Sub)

                    End Try
                    ' Reached after success or after a handled exception, so the command is always
                    ' enabled again and the status properties are refreshed.
                    IsUpdating = False

                End Sub
            ' The task is not awaited, so UpdateNow returns at once and all results reach the UI
            ' only through the dispatcher calls.
            System.Threading.Tasks.Task.Run(StartAction)
        End Sub

        ''' <summary>
        ''' Built without a CanExecute function, so it is not tied to IsUpdating.
        ''' </summary>
        Private _ManualUpdateCommand As New Comando(Sub() ManualUpdate)
        Public ReadOnly Property ManualUpdateCommand As Comando
            Get
                Return _ManualUpdateCommand
            End Get
        End Property

        Private Sub ManualUpdate()

            ' The --update argument is the update base URI combined with the release name of the
            ' entry assembly.
            Dim Params As String = ValmeZo.ExtensionesDeString.NoTranslate($"--update={ExtensionesDeUri.CombineUrl(Uris.UpdateBase, EntryAssembly.ReleaseName)}")
            ' The executable path is quoted so that a path with spaces stays one argument. The
            ' text is built even when UpdateExe is missing, so the user can still see or copy it;
            ' running it is checked again below.
            Dim CMD As String = ValmeZo.ExtensionesDeString.NoTranslate($"""{Files.UpdateExe?.FullName}"" {Params}")

            Dim msg As New StringBuilder

            msg.AppendLine(ValmeZo.Language.Literals.YouCanAlsoUpdateCronoAtAnyTimeByRunningThisApplicationFromTheCommandLineCmdColon)
            msg.AppendLine()
            msg.AppendLine(CMD)
            msg.AppendLine()
            msg.AppendLine(ValmeZo.Language.Literals.AskWantToRunItNow)

            Dim AskMessage As New Common.Message(msg.ToString, Common.MessageType.Question)

            ' An extra dialog button copies the exact command line to the clipboard and confirms
            ' it, without closing the question flow.
            Dim CopiarACL As New Comando(ValmeZo.Language.Literals.CopyCommand, Sub()
                                                                            SystemClipboard.Copy(CMD)
                                                                            UserInteraction.Box(ValmeZo.Language.Literals.TheTextHasBeenCopiedToClipboard)
                                                                        End Sub, Nothing) With {.Icono = CargarImagenDevExpress("edit", "Copy_16x16.png")}
            ' Only a Yes answer goes on; any other result leaves the method without running
            ' anything.
            If MessageBoxResult.Yes = DorsaVelMessajeBox.AskQuestion(AskMessage, New DorsaVelMessageBoxComandInfo() {CopiarACL.ToDorsaVelMessageBoxComandInfo(False)}) Then

                If Files.UpdateExe Is Nothing Then
                    UserInteraction.BoxError(ValmeZo.Language.Literals.TheUpdateHasNotBeenExecutedBecauseTheCurrentInstallationIsNotCorrectDotCheckIfTheUpdateExeFileExists)
                    Return
                End If
                ' Only the arguments are passed, since the executable is the file itself. The user
                ' is told the process runs silently and may take minutes, because nothing here
                ' waits for it or reports its result.
                Files.UpdateExe.CmdStart(Params)
                UserInteraction.Box(ValmeZo.Language.Literals.TheUpdateSearchHasStartedIfANewerVersionIsFoundItWillBeDownloadedAndInstalled & " " & ValmeZo.Language.Literals.TheProcessIsSilentAndMayTakeAFewMinutesDependingOnYourConnectionSpeed)

            End If

        End Sub

    End Class
End Class

End Namespace
