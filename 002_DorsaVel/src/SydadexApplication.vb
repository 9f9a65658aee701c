Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports System.Windows.Threading
Imports ValmeZo
Imports Sydadex.Sql

''' <summary>
''' Base of the WPF programs started by Start.Main: it builds the main window (NewMainWindow), reads
''' the user's properties, handles errors that reach the dispatcher and offers the helpers the views
''' share (active window, icon, DPI, long actions, activating another instance).
''' </summary>
Public MustInherit Class SydadexApplication
    Inherits Application

    Public Sub New()
        AddHandler DispatcherUnhandledException, AddressOf OnDispatcherUnhandledException
        AddHandler AppDomain.CurrentDomain.UnhandledException, AddressOf OnDomainUnhandledException
        ' The application-wide keys (converters, brushes, styles, texts) the views look up as
        ' StaticResource.
        Resources.MergedDictionaries.Add(New ResourceDictionary With {.Source = New Uri("pack://application:,,,/DorsaVel;component/Themes/ApplicationResources.xaml", UriKind.Absolute)})
    End Sub

#Region "Shared"

    ''' <summary>
    ''' The running application, or Nothing when none (or another kind) runs.
    ''' </summary>
    Public Shared Shadows ReadOnly Property Current As SydadexApplication
        Get
            Return TryCast(Application.Current, SydadexApplication)
        End Get
    End Property

    ''' <summary>
    ''' Device pixels per independent pixel of the main window (1 without one), for FormattedText.
    ''' </summary>
    Public Shared ReadOnly Property PixelsPerDip As Double
        Get
            Try
                Dim app = Application.Current
                If app Is Nothing Then Return 1.0
                Return app.Dispatcher.Invoke(
                    Function()
                        Dim visual As Visual = If(app.MainWindow, app.Windows.OfType(Of Window).FirstOrDefault)
                        Return If(visual Is Nothing, 1.0, VisualTreeHelper.GetDpi(visual).PixelsPerDip)
                    End Function)
            Catch ex As Exception
                ex.ExcepcionSilenciosa
                Return 1.0
            End Try
        End Get
    End Property

    ''' <summary>
    ''' When another instance has the location open (or this one), its window is brought to the
    ''' front and True is returned; otherwise False and nothing happens.
    ''' </summary>
    Public Shared Function TryActivateExistingInstance(location As IFileLocation) As Boolean
        Dim instance = Instances.Find(location)
        If instance Is Nothing Then Return False
        If instance.IsCurrent Then
            Current?.Dispatcher.Invoke(Sub() Current.MainWindow?.Activate())
            Return True
        End If
        Try
            Microsoft.VisualBasic.Interaction.AppActivate(instance.ProcessId)
            Return True
        Catch ex As Exception
            ' A process that cannot be activated (closing, no window) does not hold the location.
            ex.ExcepcionSilenciosa
            Return False
        End Try
    End Function

    ''' <summary>
    ''' An instance left without a document closes when other instances are running, so only one
    ''' empty window stays open.
    ''' </summary>
    Public Shared Sub CloseCurrentApplicationIfOtherOpened()
        Dim app = Current
        If app Is Nothing OrElse Not Instances.Others.Any Then Return
        app.Dispatcher.BeginInvoke(Sub() app.Shutdown())
    End Sub

    ''' <summary>
    ''' Runs a long action on the calling thread with the wait cursor shown, timed in the session
    ''' log under header. Its errors reach the caller.
    ''' </summary>
    Public Shared Sub ExecuteLongAction(action As Action, header As String)
        ExecuteLongAction(New Controls.WaitWindowOptions With {.Action = action, .Header = header, .ThrowExecutionExceptions = True})
    End Sub

    ''' <summary>
    ''' Runs options.Action with the wait cursor shown and logs it in the session information.
    ''' Errors are rethrown when ThrowExecutionExceptions is set and shown to the user otherwise.
    ''' </summary>
    Public Shared Sub ExecuteLongAction(options As Controls.WaitWindowOptions)
        If options?.Action Is Nothing Then Return
        Dim header = If(String.IsNullOrEmpty(options.Header), Language.Literals.PleaseWait, options.Header)
        Dim previousCursor As Cursor = Nothing
        Dim dispatcher = Application.Current?.Dispatcher
        dispatcher?.Invoke(Sub()
                               previousCursor = Mouse.OverrideCursor
                               Mouse.OverrideCursor = Cursors.Wait
                           End Sub)
        Try
            SessionInformation.Add(header, options.Action)
        Catch ex As Exception When Not options.ThrowExecutionExceptions
            UserInteraction.Box(ex)
        Finally
            dispatcher?.Invoke(Sub() Mouse.OverrideCursor = previousCursor)
        End Try
    End Sub

    Public Shared Function ExecuteLongFunction(Of T)(f As Func(Of T)) As T
        Return ExecuteLongFunction(f, Nothing)
    End Function

    Public Shared Function ExecuteLongFunction(Of T)(f As Func(Of T), header As String) As T
        Dim result As T = Nothing
        ExecuteLongAction(Sub() result = f.Invoke(), header)
        Return result
    End Function

#End Region

#Region "Main window"

    ''' <summary>
    ''' The program's main window, new on each call.
    ''' </summary>
    Public MustOverride Function NewMainWindow() As Window

    ''' <summary>
    ''' Builds the main window and makes it the application's MainWindow. The program closes with
    ''' it.
    ''' </summary>
    Public Function CreateMainWindow() As Window
        Dim window = NewMainWindow()
        MainWindow = window
        ShutdownMode = ShutdownMode.OnMainWindowClose
        If window.Icon Is Nothing Then window.Icon = Icono()
        Return window
    End Function

    Private _Icono As ImageSource
    ''' <summary>
    ''' The program's icon: the main window's, or the one of the entry executable.
    ''' </summary>
    Public Function Icono() As ImageSource
        If _Icono Is Nothing Then
            _Icono = MainWindow?.Icon
            If _Icono Is Nothing AndAlso Environment.ProcessPath IsNot Nothing Then _Icono = New IO.FileInfo(Environment.ProcessPath).ToImageSource()
        End If
        Return _Icono
    End Function

    ''' <summary>
    ''' What the open document is, for the environment information panel; Nothing when the
    ''' program has no document of that kind.
    ''' </summary>
    Public Overridable Function GetDocumentInfo() As DocumentInfo
        Return Nothing
    End Function

#End Region

#Region "User properties"

    Private _UserProperties As IUserProperties(Of RecentFile)
    ''' <summary>
    ''' The user's settings and recent files, read once on first use.
    ''' </summary>
    Public ReadOnly Property UserProperties As IUserProperties(Of RecentFile)
        Get
            If _UserProperties Is Nothing Then _UserProperties = ReadUserProperties()
            Return _UserProperties
        End Get
    End Property

    Protected MustOverride Function ReadUserProperties() As IUserProperties(Of RecentFile)

#End Region

#Region "Errors"

    ''' <summary>
    ''' True once an error the program cannot survive was raised: closing then saves backups
    ''' instead of asking.
    ''' </summary>
    Public Property IsCrashing As Boolean

    ''' <summary>
    ''' An error of a view is shown to the user and the program goes on.
    ''' </summary>
    Private Sub OnDispatcherUnhandledException(sender As Object, e As DispatcherUnhandledExceptionEventArgs)
        e.Handled = True
        Try
            UserInteraction.Box(e.Exception)
        Catch ex As Exception
            e.Exception.ExcepcionSilenciosa
        End Try
    End Sub

    ''' <summary>
    ''' An error outside the dispatcher ends the process: the main window is closed while
    ''' IsCrashing is set, so open documents are backed up.
    ''' </summary>
    Private Sub OnDomainUnhandledException(sender As Object, e As UnhandledExceptionEventArgs)
        If Not e.IsTerminating Then Return
        IsCrashing = True
        TryCast(e.ExceptionObject, Exception)?.ExcepcionSilenciosa
        Try
            Dispatcher.Invoke(Sub() MainWindow?.Close(), DispatcherPriority.Send, System.Threading.CancellationToken.None, TimeSpan.FromSeconds(10))
        Catch ex As Exception
            ex.ExcepcionSilenciosa
        End Try
    End Sub

#End Region

End Class
