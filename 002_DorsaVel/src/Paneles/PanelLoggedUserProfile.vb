' Shows the logged-in user's profile and Calendas home data in a dialog built from a WebToken. The
' constructor fixes the window size, hides the accept icon, keeps the token and builds the view
' model from it. Commands open web links, project properties and project or calendar URIs, or
' refresh the home data. A refresh sets a busy flag and shows loading text and image. It then
' awaits the token's data read and copies the result. Its Finally block restores the idle state,
' and the busy flag disables the refresh command while a refresh is running.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports Sydadex.API.Calendas
Imports ValmeZo
Imports ValmeZo.Language
Imports Crono.Sql
Imports DorsaVel.Controls

Namespace Paneles
Partial Public Class PanelLoggedUserProfile
    Inherits PanelBase
    Private Shared ReadOnly RefreshImageResource As ImageSource = Recursos.BitmapImage("/Resources/img/32x32/refresh.png")

    <ModelProperty> Public Property Mail As String
    <ModelProperty> Public Property Username As String
    <ModelProperty> Public Property AuthenticationTime As Date?

    <ModelProperty> Public Property CalendasHomeData As HomeData

    <ModelProperty> Public Property IsCalendasDataUpdated As Boolean

    Public Property RefreshImage As ImageSource = RefreshImageResource
    Public Property RefreshText As String = Literals.Update

    Public Property SelectedView As PanelLoggedUserProfileViews

    Public Property IsUpdatingHomeData As Boolean

    Private ReadOnly Token As WebToken

    Private Sub New(userToken As WebToken)
        MyBase.New(Literals.Profile)

        InitializeComponent()

        ' The start size is the current MinWidth and MinHeight, so the window opens at its minimum
        ' size.
        Dim sz = New Size(MinWidth, MinHeight)

        StartSize = sz
        IsHeightSizable = False
        AcceptIconVisible = False

        ' The token is kept because OpenProjectProperties and UpdateHomeData use it after
        ' construction.
        Me.Token = userToken

        EstablecerViewModel(userToken, False)
    End Sub

    Public ReadOnly Property OpenWebCommand As Comando = New Comando(AddressOf OpenWeb)
    Public ReadOnly Property OpenProjectPropertiesCommand As Comando = New Comando(AddressOf OpenProjectProperties)
    Public ReadOnly Property OpenProjectUriCommand As Comando = New Comando(AddressOf ExtensionesCalendasAPI.OpenProjectUri)
    Public ReadOnly Property OpenCalendarUriCommand As Comando = New Comando(AddressOf ExtensionesCalendasAPI.OpenCalendarUri)
    Public ReadOnly Property UpdateHomeDataCommand As New Comando(AddressOf UpdateHomeDataExec, AddressOf UpdateHomeDataCanExec)

    Private Sub OpenProjectProperties(p As HomeData_Projects)
        PanelCalendasProjectProperties.Show(Token, p)
    End Sub

    Private Sub OpenWeb(url As String)
        url.ToUri.Start()
    End Sub

    Private Async Function UpdateHomeData() As Task
        Try
            IsUpdatingHomeData = True

            RefreshText = Literals.UpdatingEllipsis
            RefreshImage = ImagenesAnimadas.LoadingAnimado

            ' Token.ReadCalendasData is run through ViewModelClon.RunTask and awaited. The new
            ' data is read back from the token only if this call does not throw.
            Await ViewModelClon.RunTask(AddressOf Token.ReadCalendasData)

            CalendasHomeData = Token.CalendasHomeData

        Catch ex As Exception
            ' If the read fails, CalendasHomeData keeps its previous value.
            Box(ex)
        Finally
            RefreshText = Literals.Update
            RefreshImage = RefreshImageResource

            ' The flag is cleared in Finally, so refresh becomes available again even after an
            ' error.
            IsUpdatingHomeData = False

            ' RefreshText, RefreshImage and IsUpdatingHomeData are plain auto-properties, so this
            ' call refreshes the bindings that show them.
            Me.NotifySomePropertiesMightHaveChanged
        End Try
    End Function

    ''' <summary>
    ''' The command takes a Sub. Exceptions are already handled inside UpdateHomeData.
    ''' </summary>
    Private Async Sub UpdateHomeDataExec()
        Await UpdateHomeData
    End Sub

    Private Function UpdateHomeDataCanExec() As Boolean
        Return Not IsUpdatingHomeData
    End Function

    Public Shared Function Show(user As WebToken) As Boolean
        Return VentanaBase.MostrarVentana(New PanelLoggedUserProfile(user))
    End Function
End Class
End Namespace
