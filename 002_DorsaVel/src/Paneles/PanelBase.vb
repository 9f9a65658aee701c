' Base user control for panels hosted in a window. It holds sizing, button and title settings,
' binds a model through a view-model clone, and saves that clone back to the model. Close and
' async save share one cancellation token source, and each replaces it so earlier work is
' cancelled before new work starts.
Imports System.Threading
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media
Imports ValmeZo
Imports ValmeZo.Language

Namespace Paneles
Public Class PanelBase
    Inherits UserControl

    'Exceptiones producidas al validar el modelo:
    Friend ReadOnly BindingExceptions As New List(Of Exception)

    Public Property StatusBar As Control

    Public Property StartSize As Size

    Public Property IsWidthSizable As Boolean = True

    Public Property IsHeightSizable As Boolean = True

    Public Property ExtraActions As IEnumerable(Of Comando)
    Public Property AcceptButtonIcon As ImageSource = Recursos.BitmapImage("/Resources/img/32x32/disk_blue.png")
    Public Property AcceptButtonText As String = Literals.Accept
    Public Property AcceptAsync As Boolean
    Public ReadOnly Property HelpName As String

    Public Sub New()
    End Sub

    'No usamos Public ReadOnly Property para que podamos redefinirla:
    'Si redefinimos una propiedad es obligatorio hacerlo con la misma accesibilidad, es decir, con su mismo nombre de Property,
    'en caso de que estas heredadas empleen un nombre distinto, no podremos redefinirla.
    Protected WithEvents _ViewModelClon As ViewModelClon(Of Object)
    Public Property ViewModelClon As ViewModelClon(Of Object)
        Get
            Return _ViewModelClon
        End Get
        Set(value As ViewModelClon(Of Object))
            _ViewModelClon = value
        End Set
    End Property

    ''' <summary>
    ''' esTwoWay picks a two-way or a plain clone. The clone becomes the DataContext, so the panel's
    ''' bindings read and write the clone, not the model directly.
    ''' </summary>
    Protected Sub EstablecerViewModel(modelo As Object, esTwoWay As Boolean)
        If esTwoWay Then
            ViewModelClon = New TwoWayViewModelClon(Of Object)(modelo, Me)
        Else
            ViewModelClon = New ViewModelClon(Of Object)(modelo, Me)
        End If

        DataContext = ViewModelClon
    End Sub


    Public Event CambiosGuardados As EventHandler

    ''' <summary>
    ''' Saving pushes the clone's values into the model and raises CambiosGuardados. With no view
    ''' model nothing is saved, but the result is still True.
    ''' </summary>
    Public Overridable Function GuardarCambios() As Boolean
        If ViewModelClon IsNot Nothing Then
            ViewModelClon.SaveModel()
            RaiseEvent CambiosGuardados(Me, EventArgs.Empty)
            Return True
        Else
            Return True
        End If
    End Function

    Protected CancelationToken As New CancellationTokenSource

    ''' <summary>
    ''' Cancels the current source unless it is already cancelled, then swaps in a fresh one. Work
    ''' holding the old token stops, while later calls get an uncancelled token.
    ''' </summary>
    Protected Sub CancelAndNewToken()
        If Not CancelationToken.IsCancellationRequested Then CancelationToken.Cancel()
        CancelationToken = New CancellationTokenSource
    End Sub

    Public Property AcceptIconVisible As Boolean = True

    Public Property MostrarBtnCancelar As Boolean = True
    Public Property MostrarBtnAceptar As Boolean = True

    Private _BtnAceptarSoloCierra As Boolean = False
    Public Property BtnAceptarSoloCierra As Boolean
        Get
            Return _BtnAceptarSoloCierra
        End Get
        Set(value As Boolean)
            ' Turning this on hides the accept icon; turning it off does not bring the icon back.
            If value Then AcceptIconVisible = False
            _BtnAceptarSoloCierra = value
        End Set
    End Property

    Public Property Titulo As String

    Public Sub New(titulo As String)
        Me.Titulo = titulo
    End Sub

    Public Sub New(titulo As String, helpName As String)
        Me.New(titulo)
        Me._HelpName = helpName
    End Sub

    Public Overridable Sub OnClose()
        CancelAndNewToken()
    End Sub

    Protected Sub Aceptar()
        ' Needs a VentanaBase among the visual ancestors, which performs the accept.
        Me.VisualTreeAncestor(Of VentanaBase)().OnAccept()
    End Sub

    Public Sub Close()
        Window.GetWindow(Me).Close()
    End Sub

    Public Overridable Async Function GuardarCambiosAsync() As Task(Of Boolean)
        CancelAndNewToken()
        Return Await Task.Run(Function() True, CancelationToken.Token)
    End Function
End Class
End Namespace
