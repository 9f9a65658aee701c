' Shows and edits the properties of one Calendas project. The private constructor first binds the
' view model to the home-list entry. It then fetches the project page and, only for owners, the
' full project record, and decrypts the server string from whichever of the two applies. The
' last-event properties prefer the detailed event from the page and fall back to the home-list
' summary. GuardarCambios writes back only the support URL and the server, while Show opens the
' window and, when it is accepted, re-imports registered servers from the token's home data.
Imports System.Windows
Imports Sydadex.API.Calendas
Imports ValmeZo
Imports Crono.Sql

Namespace Paneles
Partial Public Class PanelCalendasProjectProperties
    Inherits PanelBase

    <ModelProperty> Public Property Id As String
    <ModelProperty> Public Property Code As String
    <ModelProperty> Public Property Name As String
    Public Property ShortName As String
    <ModelProperty> Public Property Description As String
    <ModelProperty> Public Property IsPrivate As Boolean
    Public ReadOnly Property AccessString As String
        Get
            If Not IsPrivate Then Return ValmeZo.Language.Literals._Public
            Return ValmeZo.Language.Literals._Private
        End Get
    End Property
    <ModelProperty> Public Property Owner As String
    <ModelProperty> Public Property IsOwned As Boolean
    <ModelProperty> Public Property LastEvent As HomeData_Projects_LastEvent
    Public ReadOnly Property ServerName As String
        Get
            ' The null-conditional makes ServerName Nothing while no server is set, for example
            ' when the constructor's fetch failed.
            Return Me.Server?.Name
        End Get
    End Property
    Public Property Server As RegisteredServer
    Public Property SupportUrl As String

    Public Property LastEventDetailed As ProjectData_LastEvents
    Public ReadOnly Property LastEventInfo As String
        Get
            Dim result As New System.Text.StringBuilder

            ' With no detailed event, the summary dates are used; if that is also Nothing, each
            ' line ends empty after its label.
            If Me.LastEventDetailed Is Nothing Then
                result.AppendLine($"{ValmeZo.Language.Literals.StartDateColon} {Me.LastEvent?.StartDate}")
                result.AppendLine($"{ValmeZo.Language.Literals.EndDateColon} {Me.LastEvent?.EndDate}")
            Else
                result.AppendLine($"{ValmeZo.Language.Literals.StartDateColon} {Me.LastEventDetailed?.StartDate}")
                result.AppendLine($"{ValmeZo.Language.Literals.EndDateColon} {Me.LastEventDetailed?.EndDate}")
            End If

            Return result.ToString.TrimAllWhitespace
        End Get
    End Property

    Public ReadOnly Property LastEventStart As String
        Get
            ' The detailed date takes precedence: if it is Nothing and the summary has a date, the
            ' summary's date is used, and if both are Nothing the property is Nothing.
            Dim startDate = {Me.LastEventDetailed?.StartDate, Me.LastEvent?.StartDate}.FirstNotNull
            If startDate Is Nothing Then Return Nothing
            Return startDate.Value.LocalDateTime.ToLocalDateTimeString
        End Get
    End Property

    Public ReadOnly Property LastEventStatus As String
        Get
            ' Same precedence as LastEventStart: detailed status first, then the summary status.
            Return {Me.LastEventDetailed?.Status, Me.LastEvent?.Status}.FirstNotNull
        End Get
    End Property

    Public ReadOnly Property LastEventId As String
        Get
            Return {Me.LastEventDetailed?.Id, Me.LastEvent?.Id}.FirstNotNull
        End Get
    End Property

    Public ReadOnly Property ShowDetailedEvent As Boolean
        Get
            Return Me.LastEventDetailed IsNot Nothing
        End Get
    End Property

    Public Property Followers As IEnumerable(Of ProjectData_Followers)

    Public ReadOnly Property AllowEdit As Boolean
        Get
            ' Project is assigned only for owners and only after ReadProject succeeds, so a failed
            ' load keeps editing off even for an owner.
            Return Me.IsOwned AndAlso Me.Project IsNot Nothing
        End Get
    End Property

    Public Property SelectedView As PanelCalendasProjectPropertiesViews

    Private Sub New(sessionToken As WebToken, selectedProject As HomeData_Projects)
        MyBase.New(ValmeZo.Language.Literals.Project)
        InitializeComponent()
        Me.Token = sessionToken
        Me.HomeProject = selectedProject
        MyBase.StartSize = New Size(MyBase.MinWidth, MyBase.MinHeight)
        IsHeightSizable = True
        AcceptIconVisible = False
        ' Runs before the remote calls; if they throw, the catch shows a message and the panel
        ' keeps only what this call set.
        Me.EstablecerViewModel(selectedProject, False)
        Try
            Dim clienteCalendas As New CalendasClient(sessionToken)
            Dim data = clienteCalendas.GetPageProject(selectedProject.Id)
            With Me
                .Name = data.Name
                .ShortName = data.ShortName
                .Description = data.Description
                .IsPrivate = data.IsPrivate
                .Owner = data.Owner
                .IsOwned = data.IsOwned
                .Followers = data.Followers
                ' Takes the last entry of LastEvents; an empty list gives Nothing, which turns
                ' ShowDetailedEvent off.
                .LastEventDetailed = data.LastEvents.LastOrDefault
                Dim encryptedServer As String
                ' Owners take the server and support URL from the full record, which is kept in
                ' Project so that GuardarCambios can update it; everyone else takes them from the
                ' page data.
                If .IsOwned Then
                    Me.Project = clienteCalendas.ReadProject(selectedProject.Id)
                    encryptedServer = .Project.Server
                    .SupportUrl = .Project.SupportUrl
                Else
                    encryptedServer = data.Server
                    .SupportUrl = data.SupportUrl
                End If
                .Server = RegisteredServer.Decrypt(encryptedServer)
                ' The properties above are assigned directly, so one notification refreshes all
                ' bindings at once.
                Me.NotifySomePropertiesMightHaveChanged()
            End With
        Catch ex As Exception
            UserInteraction.Box(ValmeZo.Language.Literals.CouldNotGetProjectInformation, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Set only in the constructor; its being Nothing blocks both editing and saving.
    ''' </summary>
    Private ReadOnly Project As API.Calendas.Project
    Private ReadOnly HomeProject As API.Calendas.HomeData_Projects
    Private ReadOnly Token As Common.WebToken

    Public ReadOnly Property OpenProjectUriCommand As New Comando(Sub() HomeProject.OpenProjectUri)
    Public ReadOnly Property OpenCalendarUriCommand As New Comando(Sub() HomeProject.OpenCalendarUri)
    ''' <summary>
    ''' Opens whichever event LastEventId picked, detailed or summary.
    ''' </summary>
    Public ReadOnly Property OpenLastEventCommand As New Comando(Sub() HomeProject.OpenProjectEventUri(Me.LastEventId))

    Private Sub ChangeServer()
        ' With no server yet, a new empty RegisteredServer is offered, and Server is replaced only
        ' when the dialog is accepted.
        Dim editedServer = Me.Server.IfIsNull(Function() New RegisteredServer)
        If PanelRegisteredServer.Show(editedServer, Nothing) Then
            Me.Server = editedServer
        End If
    End Sub
    ''' <summary>
    ''' Enabled only while AllowEdit holds.
    ''' </summary>
    Public ReadOnly Property ChangeServerCommand As New Comando(
                                                       Sub() ChangeServer(),
                Function() Me.AllowEdit)

    Public Overrides Function GuardarCambios() As Boolean
        ' Non-owners, or a failed load, skip the API call and return True, so closing still
        ' succeeds.
        If Me.IsOwned AndAlso Me.Project IsNot Nothing Then
            Try
                Dim clienteCalendas As New CalendasClient(Me.Token)
                Me.Project.SupportUrl = Me.SupportUrl
                ' A Nothing server clears Project.Server instead of leaving the old value.
                Me.Project.Server = Me.Server?.Encrypt
                clienteCalendas.UpdateProject(Me.Id, Me.Project)
                Return True
            Catch ex As Exception
                UserInteraction.Box(ex)
                ' Returning False after the message reports the failed save to the caller.
                Return False
            End Try
        End If
        Return True
    End Function
    ''' <summary>
    ''' Enabled only when SupportUrl converts to a URI, so Start is never reached with a value that
    ''' TryToUri rejects.
    ''' </summary>
    Public ReadOnly Property GoToSupportUrlCommand As New Comando(Sub() Me.SupportUrl.ToUri.Start,
                Function() Me.SupportUrl.TryToUri IsNot Nothing)

    Public Shared Function Show(token As WebToken, project As HomeData_Projects) As Boolean
        ' The server import runs only when the window reports True.
        Dim window = VentanaBase.MostrarVentana(New PanelCalendasProjectProperties(token, project)) : If window Then
            Config.Common.ImportRegisteredServersFromCalendas(token.CalendasHomeData)
            Return True
        End If
        Return False
    End Function

End Class
End Namespace
