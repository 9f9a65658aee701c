Namespace MarkupExtensions
''' <summary>
''' The address of a Sydadex server (ServerUri, two-way: typed text that is not an absolute URI leaves
''' it Nothing) with a button that runs CredentialsCommand.
''' </summary>
Public Class ServerExpander
    Inherits UserControl

    ''' <summary>
    ''' BindsTwoWayByDefault means a binding with no Mode gets the parsed address back from the
    ''' typed text.
    ''' </summary>
    Public Shared ReadOnly ServerUriProperty As DependencyProperty = DependencyProperty.Register("ServerUri", GetType(Uri), GetType(ServerExpander), New FrameworkPropertyMetadata(Nothing, FrameworkPropertyMetadataOptions.BindsTwoWayByDefault, AddressOf OnServerUriChanged))
    ''' <summary>
    ''' This command is not bound in a template; OnCredentialsCommandChanged copies it onto the
    ''' button.
    ''' </summary>
    Public Shared ReadOnly CredentialsCommandProperty As DependencyProperty = DependencyProperty.Register("CredentialsCommand", GetType(ICommand), GetType(ServerExpander), New FrameworkPropertyMetadata(Nothing, AddressOf OnCredentialsCommandChanged))

    Private ReadOnly Direccion As New TextBox With {.Margin = New Thickness(5)}
    ''' <summary>
    ''' The button text is read once, when the control is made.
    ''' </summary>
    Private ReadOnly Credenciales As New Button With {.Content = ValmeZo.Language.Literals.EditCredential, .Margin = New Thickness(5), .Padding = New Thickness(6, 0, 6, 0)}
    ''' <summary>
    ''' The flag is True while one side is copying to the other. It stops the loop in which typed
    ''' text sets ServerUri, ServerUri rewrites the text, and that text sets ServerUri again.
    ''' </summary>
    Private Sincronizando As Boolean

    Public Sub New()
        Dim row As New DockPanel
        DockPanel.SetDock(Credenciales, Dock.Right)
        row.Children.Add(Credenciales)
        row.Children.Add(Direccion)
        ' The text is parsed on every keystroke, so ServerUri changes while the user types.
        AddHandler Direccion.TextChanged, Sub() TomarDireccion()
        Content = row
    End Sub

    Public Property ServerUri As Uri
        Get
            Return GetValue(ServerUriProperty)
        End Get
        Set(value As Uri)
            SetValue(ServerUriProperty, value)
        End Set
    End Property

    Public Property CredentialsCommand As ICommand
        Get
            Return GetValue(CredentialsCommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(CredentialsCommandProperty, value)
        End Set
    End Property

    Private Sub TomarDireccion()
        ' The flag is also set while OnServerUriChanged writes the text, so that write is not
        ' parsed back.
        If Sincronizando Then Return
        Dim parsed As Uri = Nothing
        Sincronizando = True
        ServerUri = If(System.Uri.TryCreate(Direccion.Text.Trim, UriKind.Absolute, parsed), parsed, Nothing)
        Sincronizando = False
    End Sub

    Private Shared Sub OnServerUriChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        Dim s = DirectCast(d, ServerExpander)
        ' The flag is set while TomarDireccion sets ServerUri, so the text the user is typing is
        ' never replaced by the Uri's own form.
        If s.Sincronizando Then Return
        s.Sincronizando = True
        s.Direccion.Text = e.NewValue?.ToString
        s.Sincronizando = False
    End Sub

    Private Shared Sub OnCredentialsCommandChanged(d As DependencyObject, e As DependencyPropertyChangedEventArgs)
        ' A new value that is not an ICommand leaves the button with no command.
        DirectCast(d, ServerExpander).Credenciales.Command = TryCast(e.NewValue, ICommand)
    End Sub
End Class
End Namespace
