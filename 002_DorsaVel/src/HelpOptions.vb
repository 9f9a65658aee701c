' Collects the help-menu actions as shared Comando properties, each wrapping one of the shared
' methods below, so views can bind to them without creating an instance. The manual address
' prefers a URI registered for the entry assembly and otherwise uses Uris.HelpUri, and the manual
' caption follows the same choice through HasOwnManual. Three commands also take a second Boolean
' function: the sign-in command's checks that no licence is loaded, and the session-info and
' garbage-collector commands' check that the Control key is held.
Imports ValmeZo
Imports DorsaVel.Paneles

Public Class HelpOptions

    Private Shared ReadOnly CronoSiteUri As Uri = New Uri("https://crono.example/")

    Public Shared ReadOnly Property ManualUri() As Uri
        Get
            ' The entry assembly's own manual comes first in the array, so FirstNotNull prefers it
            ' and uses Uris.HelpUri only when that lookup gives Nothing.
            Return {Help.GetAssemblyUri(EntryAssembly.AssemblyName), Uris.HelpUri}.FirstNotNull
        End Get
    End Property

    Public Shared ReadOnly Property HasOwnManual() As Boolean
        Get
            ' Repeats the lookup ManualUri puts first, so this is True exactly when the manual is
            ' the assembly's own rather than the general help URI.
            Return Help.GetAssemblyUri(EntryAssembly.AssemblyName) IsNot Nothing
        End Get
    End Property

    Public Shared ReadOnly Property CronoManualText() As String
        Get
            ' With its own manual, the caption is the ParameterManual format filled with the
            ' product name; otherwise it is the fixed CronoManual literal.
            If HasOwnManual Then
                Return String.Format(Language.Literals.ParameterManual, EntryAssembly.AssemblyProduct)
            Else
                Return Language.Literals.CronoManual
            End If
        End Get
    End Property

    Public Shared ReadOnly SupportCommunityUrl As Uri = New Uri("https://github.com/example/CronoSupport/issues")

    ''' <summary>
    ''' The private constructor leaves the shared members as the only way in.
    ''' </summary>
    Private Sub New()
    End Sub

    ''' <summary>
    ''' The command parameter goes through CBool, so Nothing becomes False and a value CBool cannot
    ''' convert, such as "abc", throws InvalidCastException.
    ''' </summary>
    Public Shared ReadOnly Property AboutCommand As Comando = New Comando(Sub(a) AbrirAcercaDe(CBool(a)))

    ''' <summary>
    ''' CheckForUpdates returns the panel's Boolean result, and the command discards it, as
    ''' GlobalOptionsCommand does.
    ''' </summary>
    Public Shared ReadOnly Property CheckForUpdatesCommand As Comando = New Comando(Sub() CheckForUpdates)

    ''' <summary>
    ''' The second function is True only while LicenceConfiguration.Licence is Nothing.
    ''' </summary>
    Public Shared ReadOnly Property SignInCommand As Comando = New Comando(Sub() Register, Function() LicenceConfiguration.Licence Is Nothing)

    Public Shared ReadOnly Property SupportCommunityCommand As Comando = New Comando(Sub() SupportCommunityUrl.Start)

    Public Shared ReadOnly Property ManualCommand As Comando = New Comando(Sub() ManualUri.Start)

    Public Shared ReadOnly Property VisitCronoWebpageCommand As Comando = New Comando(Sub() VisitCronoWebpage)

    Public Shared ReadOnly Property GlobalOptionsCommand As Comando = New Comando(Sub() GlobalOptions)

    Public Shared ReadOnly Property SessionInfoCommand As Comando = New Comando(Sub() SessionInfo, Function() Device.IsControlKeyDown)

    Public Shared ReadOnly Property RepositoryRegisteredServersExplorerCommand As Comando = New Comando(Sub() RepositoryRegisteredServersExplorer)

    ''' <summary>
    ''' This command always opens the jobs manager without its help button.
    ''' </summary>
    Public Shared ReadOnly Property JobManagerCommand As Comando = New Comando(Sub() JobManager(False))

    Public Shared ReadOnly Property RunGarbageCollectorCommand As Comando = New Comando(Sub() RunGarbageCollector, Function() Device.IsControlKeyDown)

    Public Shared ReadOnly Property OpenSystemInfoCommand As Comando = New Comando(Sub() OpenSystemInfo)

    Public Shared ReadOnly Property OpenTaskManagerCommand As Comando = New Comando(Sub() OpenTaskManager)

    Public Shared ReadOnly Property OpenTaskSchedulerCommand As Comando = New Comando(Sub() OpenTaskScheduler)

    Public Shared ReadOnly Property OpenCalculatorCommand As Comando = New Comando(Sub() OpenCalculator)

    Public Shared Sub RunGarbageCollector()
        ' Forces a blocking collection of all generations.
        GC.Collect()
    End Sub

    Public Shared Sub AbrirAcercaDe(opcionesAvanzadas As Boolean)
        VentanaBase.MostrarVentana(New PanelAcercaDe(opcionesAvanzadas))
    End Sub

    Public Shared Sub Register()
        PanelRegistro.Abrir()
    End Sub

    Public Shared Sub VisitCronoWebpage()
        CronoSiteUri.Start
    End Sub

    Public Shared Function GlobalOptions() As Boolean
        ' GlobalOptions and CheckForUpdates open the same panel on different views and pass back
        ' its Show result.
        Return PanelGlobalOptions.Show(PanelGlobalOptionsViews.Language)
    End Function

    Public Shared Function CheckForUpdates() As Boolean
        Return PanelGlobalOptions.Show(PanelGlobalOptionsViews.Updates)
    End Function

    Public Shared Sub SessionInfo()
        PanelSessionInfo.Show()
    End Sub

    Public Shared Sub RepositoryRegisteredServersExplorer()
        PanelRegisteredServersExplorer.Show()
    End Sub

    Public Shared Sub JobManager(showHelpButton As Boolean)
        PanelRegisteredJobsManagement.Show(showHelpButton)
    End Sub

    Public Shared Sub OpenSystemInfo()
        ' Process.Start uses the shell, which resolves these bare program names through the system
        ' path; OpenTaskScheduler reaches the scheduler through control.exe with the schedtasks
        ' argument.
        Process.Start("msinfo32")
    End Sub

    Public Shared Sub OpenTaskManager()
        Process.Start("taskmgr")
    End Sub

    Public Shared Sub OpenTaskScheduler()
        Process.Start("control", "schedtasks")
    End Sub

    Public Shared Sub OpenCalculator()
        Process.Start("calc")
    End Sub
End Class
