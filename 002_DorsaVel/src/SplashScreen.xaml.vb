Imports System.Windows
Imports ValmeZo

''' <summary>
''' The window shown while the program starts: the product, its version and the step under way.
''' Start times its creation and loading for the session log.
''' </summary>
Partial Public Class SplashScreen
    Inherits Window

    ''' <summary>
    ''' When the splash was created.
    ''' </summary>
    Public ReadOnly Property CreationTime As Date

    ''' <summary>
    ''' When the splash was loaded (shown); Date.MinValue until then.
    ''' </summary>
    Public ReadOnly Property LoadedTime As Date

    Public Sub New()
        _CreationTime = Date.Now
        InitializeComponent()
        Title = EntryAssembly.AssemblyProduct
        ProductText.Text = EntryAssembly.AssemblyProduct
        VersionText.Text = EntryAssembly.LongDescription
        AddHandler Loaded, Sub() _LoadedTime = Date.Now
    End Sub

    ''' <summary>
    ''' Shows message as the current step. Callable from any thread.
    ''' </summary>
    Public Sub SetMessage(message As String)
        If Dispatcher.CheckAccess Then
            MessageText.Text = message
        Else
            Dispatcher.Invoke(Sub() MessageText.Text = message)
        End If
    End Sub

End Class
