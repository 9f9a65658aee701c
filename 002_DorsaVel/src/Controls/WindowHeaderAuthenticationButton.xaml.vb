' A header button that keeps the signed-in user as a WebToken and drives sign-in, profile, logout
' and per-project actions from it. The constructor takes the token already in WebToken.Current, or
' else reads a stored one for the desktop client, and points the button's Command at
' ActionCommand. A click signs in when no user is set and otherwise opens the element's context
' menu. Each change of LoggedUser makes the profile and logout commands re-check whether they can
' run. When the popup menu opens, the user's home data and update flag are copied into read-only
' dependency properties for the menu to bind to, and the project commands act on the
' HomeData_Projects item passed as their parameter.
Imports DevExpress.Xpf.Bars
Imports DevExpress.Xpf.Core

Imports System.Windows
Imports System.Windows.Controls

Imports Sydadex.API.Calendas
Imports ValmeZo
Imports Crono.Sql
Imports DorsaVel.Paneles

Namespace Controls
    Partial Public Class WindowHeaderAuthenticationButton
        Inherits HeaderItemControl

        Public Shared ReadOnly LoggedUserProperty As DependencyProperty =
            DependencyProperty.Register(NameOf(LoggedUser), GetType(WebToken), GetType(WindowHeaderAuthenticationButton),
                                        New FrameworkPropertyMetadata(AddressOf OnLoggedUserPropertyChanged))

        Public Property LoggedUser As WebToken
            Get
                Return GetValue(LoggedUserProperty)
            End Get
            Set(ByVal value As WebToken)
                Me.SetValue(LoggedUserProperty, value)
            End Set
        End Property

        ''' <summary>
        ''' WPF calls this after every change of LoggedUser, including a change to Nothing; raising
        ''' CanExecuteChanged makes bound items re-run the "LoggedUser IsNot Nothing" checks, so
        ''' Profile and Logout turn on after sign-in and off after logout.
        ''' </summary>
        Private Shared Sub OnLoggedUserPropertyChanged(whab As WindowHeaderAuthenticationButton, e As DependencyPropertyChangedEventArgs)
            whab.ProfileCommand.RaiseCanExecuteChanged()
            whab.LogoutCommand.RaiseCanExecuteChanged()
        End Sub

        ''' <summary>
        ''' Registered read-only, so only code holding the key, which is this class, can set the
        ''' value; bindings read it through the public CalendasHomeDataProperty because the CLR
        ''' wrapper is Private.
        ''' </summary>
        Private Shared ReadOnly CalendasHomeDataPropertyKey As DependencyPropertyKey =
            DependencyProperty.RegisterReadOnly(NameOf(CalendasHomeData), GetType(HomeData), GetType(WindowHeaderAuthenticationButton),
                                                New FrameworkPropertyMetadata())

        Public Shared ReadOnly CalendasHomeDataProperty As DependencyProperty = CalendasHomeDataPropertyKey.DependencyProperty

        Private Property CalendasHomeData As HomeData
            Get
                Return GetValue(CalendasHomeDataProperty)
            End Get
            Set(ByVal value As HomeData)
                Me.SetValue(CalendasHomeDataPropertyKey, value)
            End Set
        End Property

        ''' <summary>
        ''' Read-only like CalendasHomeData; with no default given in the metadata, a Boolean
        ''' property starts as False.
        ''' </summary>
        Private Shared ReadOnly IsCalendasDataUpdatedPropertyKey As DependencyPropertyKey =
            DependencyProperty.RegisterReadOnly(NameOf(IsCalendasDataUpdated), GetType(Boolean), GetType(WindowHeaderAuthenticationButton),
                                                New FrameworkPropertyMetadata())

        Public Shared ReadOnly IsCalendasDataUpdatedProperty As DependencyProperty = IsCalendasDataUpdatedPropertyKey.DependencyProperty

        Private Property IsCalendasDataUpdated As Boolean
            Get
                Return GetValue(IsCalendasDataUpdatedProperty)
            End Get
            Set(ByVal value As Boolean)
                Me.SetValue(IsCalendasDataUpdatedPropertyKey, value)
            End Set
        End Property

        Public Sub New()
            Me.InitializeComponent()

            ' If the stored token read for the desktop client is Nothing as well, the button
            ' starts in the signed-out state.
            If WebToken.Current IsNot Nothing Then
                Me.LoggedUser = WebToken.Current
            Else
                Me.LoggedUser = WebToken.ReadToken(CalendasUserPool.DesktopApplicationClient)
            End If

            Me.Command = Me.ActionCommand
        End Sub

        ''' <summary>
        ''' The Async Sub lambda gives control back to the command at its first Await; SignIn and
        ''' Logout handle their own exceptions.
        ''' </summary>
        Private ReadOnly _ActionCommand As New Comando(Async Sub() Await Me.SignInOrLogout())

        Public ReadOnly Property ActionCommand As Comando
            Get
                Return Me._ActionCommand
            End Get
        End Property

        ''' <summary>
        ''' The CanExecute predicate is only re-checked when OnLoggedUserPropertyChanged raises
        ''' CanExecuteChanged.
        ''' </summary>
        Private ReadOnly _ProfileCommand As New Comando(AddressOf Me.ShowProfile, Function() Me.LoggedUser IsNot Nothing)

        Public ReadOnly Property ProfileCommand As Comando
            Get
                Return Me._ProfileCommand
            End Get
        End Property

        Private Sub ShowProfile()
            PanelLoggedUserProfile.Show(Me.LoggedUser)
        End Sub

        Private ReadOnly _LogoutCommand As New Comando(Async Sub() Await Me.Logout(), Function() Me.LoggedUser IsNot Nothing)

        Public ReadOnly Property LogoutCommand As Comando
            Get
                Return Me._LogoutCommand
            End Get
        End Property

        ''' <summary>
        ''' A fresh snapshot is taken on each opening; with no user, both properties are reset, e.g.
        ''' If(Nothing, False) gives False.
        ''' </summary>
        Private Sub PopupMenu_Opening(sender As Object, e As System.ComponentModel.CancelEventArgs)
            Me.CalendasHomeData = Me.LoggedUser?.CalendasHomeData
            Me.IsCalendasDataUpdated = If(Me.LoggedUser?.IsCalendasDataUpdated, False)
        End Sub

        ''' <summary>
        ''' Has no CanExecute predicate, so it is always enabled; the menu supplies the project item
        ''' as the parameter.
        ''' </summary>
        Private ReadOnly _OpenProjectPropertiesCommand As New Comando(
            Sub(p As HomeData_Projects)
                PanelCalendasProjectProperties.Show(Me.LoggedUser, p)
            End Sub)

        Public ReadOnly Property OpenProjectPropertiesCommand As Comando
            Get
                Return Me._OpenProjectPropertiesCommand
            End Get
        End Property

        Private ReadOnly _OpenProjectUriCommand As New Comando(Sub(p As HomeData_Projects) p.OpenProjectUri)

        Public ReadOnly Property OpenProjectUriCommand As Comando
            Get
                Return Me._OpenProjectUriCommand
            End Get
        End Property

        Private ReadOnly _OpenProjectCalendarUriCommand As New Comando(Sub(p As HomeData_Projects) p.OpenCalendarUri)

        Public ReadOnly Property OpenProjectCalendarUriCommand As Comando
            Get
                Return Me._OpenProjectCalendarUriCommand
            End Get
        End Property

        ''' <summary>
        ''' The project's SupportUrl is converted to a Uri and then started.
        ''' </summary>
        Private ReadOnly _OpenProjectSupportUriCommand As New Comando(Sub(p As HomeData_Projects) p.SupportUrl.ToUri().Start())

        Public ReadOnly Property OpenProjectSupportUriCommand As Comando
            Get
                Return Me._OpenProjectSupportUriCommand
            End Get
        End Property

        ''' <summary>
        ''' Reads p.LastEvent.Id, so the project passed in must have a LastEvent.
        ''' </summary>
        Private ReadOnly _OpenLastEventLogUriCommand As New Comando(Sub(p As HomeData_Projects) p.OpenProjectEventUri(p.LastEvent.Id))

        Public ReadOnly Property OpenLastEventLogUriCommand As Comando
            Get
                Return Me._OpenLastEventLogUriCommand
            End Get
        End Property

        ''' <summary>
        ''' One button serves both roles: sign in when signed out, or open the menu that holds
        ''' Profile and Logout when signed in.
        ''' </summary>
        Private Async Function SignInOrLogout() As Task
            If Me.LoggedUser Is Nothing Then
                Await Me.SignIn()
            Else
                ContextMenuManager.ShowElementContextMenu(Me)
            End If
        End Function

        ''' <summary>
        ''' The catch order matters: a cancelled sign-in is ignored, and any other error is shown to
        ''' the user. In both cases LoggedUser keeps its previous value.
        ''' </summary>
        Private Async Function SignIn() As Task
            Try
                Me.LoggedUser = Await WebToken.Authenticate(CalendasUserPool.DesktopApplicationClient)
            Catch ex As OperationCanceledException
            Catch ex As Exception
                UserInteraction.Box(ex)
            End Try
        End Function

        ''' <summary>
        ''' The local sign-out runs even when the remote logout throws, because that exception is
        ''' only passed to ExcepcionSilenciosa.
        ''' </summary>
        Private Async Function Logout() As Task
            Try
                Await CalendasUserPool.DesktopApplicationClient.Logout()
            Catch ex As Exception
                ex.ExcepcionSilenciosa()
            End Try
            Me.LoggedUser = Nothing
            ' Clearing WebToken.Current as well keeps a newly built button from picking up the old
            ' token in its constructor.
            WebToken.Current = Me.LoggedUser
        End Function

    End Class
End Namespace
