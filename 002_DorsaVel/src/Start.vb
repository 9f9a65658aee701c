' Drives application startup. Main, or SingleInstance when no other copy runs, builds the
' application object and shows a modal splash screen. The splash's Loaded event runs
' StartApplication on a background thread, which logs session data, may check for updates, and
' then creates and runs the main window through the splash's dispatcher. Shared fields carry state
' between these steps, chiefly Splash, App and the Restarting flag that CheckUpdates sets. The
' splash stays open until the main window loads or startup stops for a restart or an expired
' version, and its Closing event writes the timing entries.
Imports System.IO
Imports System.Reflection
Imports System.Runtime
Imports System.Threading
Imports System.Windows
Imports System.Windows.Threading
Imports ValmeZo
Imports Sydadex.Sql
Imports DevExpress.Xpf.Core
Imports WpfLocalization

Public MustInherit Class Start

    Implements IStatic

    ''' <summary>
    ''' Snapshot copied with ToList in Main, so AddSessionInfo reports the assemblies loaded at that
    ''' moment and not later ones.
    ''' </summary>
    Public Shared LoadedAssembliesOnMainStartTime As IEnumerable(Of Assembly)

    ''' <summary>
    ''' Set during type initialisation, before the shared constructor body and before Main, so it is
    ''' the earliest timestamp behind the elapsed-time entries.
    ''' </summary>
    Public Shared StartTime As DateTime = DateTime.Now

    Public Shared MainStartTime As DateTime

    Private Shared Splash As SplashScreen

    Private Shared splashInfo As SessionInformationItem

    Private Shared App As SydadexApplication

    ''' <summary>
    ''' Set only by CheckUpdates after the new version's launcher has started. StartApplication then
    ''' closes the splash and returns without creating a main window.
    ''' </summary>
    Private Shared Restarting As Boolean = False

    Protected Sub New()

    End Sub

    ''' <summary>
    ''' Starts ProfileOptimization (multicore JIT) recording in the temp directory, with one profile
    ''' file per entry assembly, so later launches can compile startup methods in parallel. It runs
    ''' before Main because Main is a shared member.
    ''' </summary>
    Shared Sub New()

        Dim tempDirectory As DirectoryInfo = Sydadex.Sql.Directories.TempDirectory
        Dim assemblyName As String = System.Reflection.Assembly.GetEntryAssembly().AssemblyName

        ProfileOptimization.SetProfileRoot(tempDirectory.FullName)
        ProfileOptimization.StartProfile($"Startup{assemblyName}.Profile")

    End Sub

    ''' <summary>
    ''' T needs a parameterless constructor and must derive from SydadexApplication, or the cast
    ''' below throws.
    ''' </summary>
    Public Shared Sub Main(Of T As Application)()

        MainStartTime = DateTime.Now

        EmergencyStop.Check()

        LoadedAssembliesOnMainStartTime = AppDomain.CurrentDomain.GetAssemblies.ToList

        App = CType(GetType(T).GetConstructor(Type.EmptyTypes).Invoke(Nothing), SydadexApplication)

        ' Holding Control+Shift at launch skips the splash and normal startup and shows only the
        ' emergency start panel.
        If Device.IsControlShiftKeyDown Then Paneles.PanelEmergencyStart.Show() : Exit Sub

        ' Splash is assigned inside this action and the next lines attach handlers to it, so Add
        ' must run the action before returning. The returned item's StartTime later marks which
        ' entries began after the splash was created.
        splashInfo = SessionInformation.Add("SplashScreen", Sub() Splash = New SplashScreen())

        Dim startApplicationAction As Action = Sub() StartApplication()

        ' The handlers are attached before ShowDialog because Loaded fires during it.
        ' StartApplication then runs off the UI thread while SetLanguage runs on it.
        AddHandler Splash.Loaded, Sub() RunInBackground(startApplicationAction)

        AddHandler Splash.Loaded, Sub() SetLanguage()

        ' Every exit path from startup goes through CloseSplash, which closes the window, so these
        ' timing entries are always written.
        AddHandler Splash.Closing, Sub() AddSessionInfo(Splash)

        ' Blocks this thread in the splash's modal loop. StartApplication later creates and runs
        ' the main window on this same dispatcher.
        Splash.ShowDialog()

    End Sub

    Public Shared Sub SetLanguage()

        ' Called from the splash's Loaded event, so both steps run on the UI thread that later
        ' hosts the main window.
        Common.Config.Common.RefreshThreadLanguage()

        WpfLocalization.LocalizationManager.UpdateValues()

    End Sub

    Public Shared Sub AddSessionInfo(splash As SplashScreen)

        Dim startItem As SessionInformationItem = SessionInformation.Add(StartTime, Language.Literals.Start)

        SessionInformation.Add(MainStartTime, EntryAssembly.LoadedAssembliesInfo(LoadedAssembliesOnMainStartTime))

        SessionInformation.Add(splash.CreationTime, Language.Literals.SplashCreated)

        ' Example: with StartTime 10:00:00.000 and LoadedTime 10:00:01.250, the entry reports 1250
        ' ms.
        SessionInformation.Add(splash.LoadedTime, String.Format(Language.Literals.LoadedSplashParenthesesAfterParameterMs, splash.LoadedTime.Subtract(StartTime).TotalMilliseconds.ToInt()))

        ' Measured from LoadedTime to now, which is inside Closing, so it gives how long the
        ' splash stayed open after loading.
        SessionInformation.Add(String.Format(Language.Literals.SplashScreenClosedParenthesesAfterParameterMs, splash.LoadedTime.MilisecondsElapsed))

        ' Ends the start span where splash creation began, so it covers type initialisation and
        ' Main up to the splash.
        startItem.EndTime = splashInfo.StartTime

        startItem.AddOrphanItems()

        splashInfo.WaitIdle()

        ' Moves every root entry that began after the splash was created under the splash item,
        ' grouping the rest of startup beneath it.
        SessionInformation.RootItems.Where(Function(i) i.StartTime > splashInfo.StartTime).ForEach(Sub(i) i.Parent = splashInfo)

    End Sub

    Public Shared Sub StartApplication()

        ' Captured once so this background thread can marshal UI work to the splash's thread.
        ' Dispatcher.Invoke waits for that work to finish.
        Dim splashDispatcher As Dispatcher = Splash.Dispatcher

        Dim context As New EngineContext

        ' Assigned inside the dispatcher lambda below. Because Invoke waits, it holds the window
        ' when the following lines use it.
        Dim mainWindow As Window = Nothing

        SessionInformation.Add(
            "StartApplication",
            Sub()

                SessionInformation.Add(Language.Literals.Startup)

                SessionInformation.Add(EntryAssembly.LoadedAssembliesInfo)

                SessionInformation.Add($"Squirrel UpdateExe: {Common.Files.UpdateExe.ExistsInfo}")
                SessionInformation.Add($"Squirrel Launcher: {Common.Files.SquirrelLauncher.ExistsInfo}")

                SessionInformation.Add(Language.Literals.CreatingMainWindow)

                Audit.TryPostSession()

                ' CheckUpdates may set Restarting, which is tested right after this block.
                If AutomaticUpdates.AutoUpdate Then SessionInformation.Add("CheckUpdates", Sub() CheckUpdates())

                SessionInformation.Add("HistoryData", Sub() Common.History.Read.OnStartup())

            End Sub)

        ' Once an update launcher has started, only the splash is closed and no main window is
        ' created.
        If Restarting Then CloseSplash() : Exit Sub

        ' An expired version shows its message on the UI thread and stops startup. An
        ' almost-expired one only warns and then continues.
        If AutomaticUpdates.CurrentVersionIsExpired Then

            splashDispatcher.Invoke(AddressOf VersionExpiredMessage)

            CloseSplash()

            Exit Sub

        End If

        If AutomaticUpdates.CurrentVersionIsAlmostExpired Then

            Dim expirationDate As Date = EntryAssembly.VersionExpirationDate

            splashDispatcher.Invoke(Sub() UserInteraction.Box(Language.Literals.ThisVersionWillExpireOnParameterYouShouldUpdateTheProductToAvoidServiceInterruption.StringFormat(expirationDate.ToLocalDateString)))

        End If

        Instances.Save()

        splashDispatcher.Invoke(Sub() mainWindow = App.CreateMainWindow())

        ' Removes itself first, so a later Loaded (WPF can raise it again when an element reloads)
        ' does not close the splash a second time.
        Dim onMainWindowLoaded As RoutedEventHandler =
            Sub()

                RemoveHandler mainWindow.Loaded, onMainWindowLoaded

                CloseSplash()

            End Sub

        AddHandler mainWindow.Loaded, onMainWindowLoaded

        SessionInformation.Add(Language.Literals.ShowingMainWindow)

        ' Runs the application loop on the splash's thread. Invoke is synchronous, so this
        ' background call returns only after Run does.
        splashDispatcher.Invoke(Sub() App.Run(mainWindow))

    End Sub

    ''' <summary>
    ''' Reached from the restart, expired-version and main-window-loaded paths. Dispatcher.Invoke
    ''' runs inline when already on the splash's thread, as in the Loaded case. Closing raises the
    ''' Closing event, so AddSessionInfo's entries are written before the two below.
    ''' </summary>
    Private Shared Sub CloseSplash()

        Splash.Dispatcher.Invoke(Sub() Splash.Close())

        SessionInformation.Add(String.Format(Language.Literals.LoadedMainWindowParenthesesAfterParameterMs, StartTime.MilisecondsElapsed))

        SessionInformation.Add(EntryAssembly.LoadedAssembliesInfo())

    End Sub

    ''' <summary>
    ''' The checks run in order. Not running the latest installed version, having no Squirrel root,
    ''' or finding no update each only log. Otherwise UpdateNow chooses between a blocking download,
    ''' unzip and relaunch, or a background download while startup continues. Any exception is shown
    ''' on the splash and swallowed, so startup goes on.
    ''' </summary>
    Private Shared Sub CheckUpdates()

        Try

            Dim nonStop As NugetDownloadProgress = New NugetDownloadProgress(Sub(progress) OnDownloadProgressChanged(progress))

            Dim squirrelRootDirectory As DirectoryInfo = SydadexDirectories.SquirrelRoot

            SessionInformation.Add(Language.Literals.CheckingForUpdatesElipsis)

            Splash.SetMessage(Language.Literals.CheckingForUpdatesElipsis)

            Dim update As ReleaseItem = AutomaticUpdates.AvailableUpdateItem

            ' Null-conditional: Nothing when no update exists. It is computed before the checks
            ' but used only in the update branch.
            Dim availableVersion As Version = update?.Version.TryToVersion

            If Not EntryAssembly.IsLastVersionInstalled Then

                SessionInformation.Add("No se está ejecutando la versión instalada más reciente.")

            ElseIf squirrelRootDirectory Is Nothing Then

                SessionInformation.Add("No parece una instalación Squirrel válida.")

            ElseIf update Is Nothing Then

                SessionInformation.Add("No se han encontrado actualizaciones.")

                Splash.SetMessage("Abriendo la aplicación...")

            Else

                SessionInformation.Add($"Hay una actualización disponible ({availableVersion})")

                nonStop.LogFile = squirrelRootDirectory.Combine("update-log.txt")

                nonStop.LastVersionAvailable = update.Version.TryToVersion

                nonStop.WriteLog(String.Format(Language.Literals.UpdateDetectedColonParameter, availableVersion.DisplayString))

                nonStop.WriteLog(String.Format(Language.Literals.CurrentVersionColonParameter, EntryAssembly.LongDescription))

                If AutomaticUpdates.UpdateNow Then

                    Dim nuget As FileInfo = AutomaticUpdates.DownloadNugetToTempDirectory(update, nonStop)

                    Splash.SetMessage(Language.Literals.UnzippingFilesElipsis)

                    Dim newVersionUnzipped As DirectoryInfo = AutomaticUpdates.UnzipNuget(nuget, update, nonStop)

                    Splash.SetMessage(Language.Literals.ItIsAlmostDone)

                    Thread.Sleep(500)

                    newVersionUnzipped.Combine(Common.Files.SquirrelLauncher.Name).Start(String.Empty, nonStop)

                    ' Set only after the launcher starts, so a failure in download, unzip or
                    ' launch leaves the current version starting normally.
                    Restarting = True

                    nonStop.WriteLog(Language.Literals.TheApplicationWillBeRestarted)

                Else

                    SessionInformation.Add("Se inicia la actualización silenciosa.")

                    ' Startup does not wait for this task, and exceptions raised inside it stay
                    ' with the task rather than reaching the Catch below.
                    Task.Run(
                        Sub()

                            AutomaticUpdates.DownloadAndUnzipNuget(update)

                        End Sub)

                End If

            End If

        Catch ex As Exception

            Splash.SetMessage($"{Language.Literals.ErrorColon} {ex.Message}")

            ex.ExcepcionSilenciosa

        End Try

    End Sub

    Public Shared Sub OnDownloadProgressChanged(ByVal e As NugetDownloadProgress)

        ' Holding Esc during a download sets UserCancelled and skips the message update.
        If Device.IsEscKeyDown Then e.UserCancelled = True : Exit Sub

        ' P0 shows a fraction as a whole percentage, for example 0.42 as 42 %, with the symbol
        ' placed as the current culture dictates.
        Dim message As String = String.Format(Language.Literals.DownloadingUpdateParameterParenthesesParameter, e.LastVersionAvailable.DisplayString, CType(e, DownloadProgress).Percentage.ToString("P0"))

        Splash.SetMessage(message)

    End Sub

    ''' <summary>
    ''' If another process of the same executable is running, it is brought to the front and handed
    ''' the arguments, and this process ends without a UI. If that handoff throws, the other process
    ''' is killed (ignoring errors) and this one starts normally.
    ''' </summary>
    Public Shared Sub SingleInstance(Of T As Application)(params() As String)

        Dim currentInstance As Process = AlreadyRunningProcess

        If currentInstance Is Nothing Then Main(Of T)() : Exit Sub

        Try

            TryInvokeManyTimes(Sub() AppActivate(currentInstance.Id), 50, 150)

            InstanceAttempt.CreateNewInstanceAttempt(params)

        Catch ex As Exception

            CoreModule.Try(Sub() currentInstance.Kill())

            Main(Of T)()

        End Try

    End Sub

    Private Shared Sub VersionExpiredMessage()

        Dim builder As New Text.StringBuilder

        builder.AppendLine(Language.Literals.ThisVersionIsTooOldConsultWithYourSystemAdministratorToInstallANewerVersionOfSydadex.AddCrLf)

        builder.AppendLine(String.Format(Language.Literals.VersionColonParameter, EntryAssembly.LongDescription))

        ' The serialized runtime information is passed to the box together with the message.
        UserInteraction.Box(builder.ToString, New RuntimeInfo().JsonSerialize)

    End Sub

    ''' <summary>
    ''' Matches processes by the entry assembly's name, then keeps the first one that is not this
    ''' process and runs from the same file, so a copy from another install path is ignored. Returns
    ''' Nothing when there is none.
    ''' </summary>
    Public Shared ReadOnly Property AlreadyRunningProcess As Process
        Get
            Dim allProcess() As Process = Process.GetProcessesByName(System.Reflection.Assembly.GetEntryAssembly.GetName.Name)
            Return allProcess.FirstOrDefault(Function(p) Not p.IsCurrent AndAlso p.IsSameFileAsCurrent)
        End Get
    End Property

End Class
