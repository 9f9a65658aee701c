' Base view model paired with the one TabBase passed to its constructor. Its close commands call
' that tab's close methods, and its save command is enabled only while the tab reports changes.
' OnModified has that state re-read and also refreshes the main save-all command.
Imports System.Windows.Media.Imaging
Imports Sydadex.Etl.View
Imports ValmeZo.Language
Imports ValmeZo.Model
Imports DorsaVel

Namespace View
Public MustInherit Class TabViewModelBase
    Inherits NotifyPropertyChanged

    Protected ReadOnly _TabBase As TabBase

    Public MustOverride ReadOnly Property Titulo As String

    Public MustOverride ReadOnly Property Nombre As String

    Public MustOverride Function Guardar() As Boolean

#Region "Comandos"

    Public Sub New(view As TabBase)

        _TabBase = view
    End Sub

    Private Sub OnTabContenidoModificado(sender As Object, e As EventArgs)
        OnModified()
    End Sub

    Protected Overridable Sub OnModified()
        GuardarCambiosCommand.RaiseCanExecuteChanged()
        ' Skipped when MainViewModel returns Nothing.
        _TabBase.MainViewModel()?.GuardarTodoCommand.RaiseCanExecuteChanged()
    End Sub

#End Region

    Private _StatusText As String

    Public Property StatusText As String
        Get
            Return _StatusText
        End Get
        Set(value As String)
            _StatusText = value
            RaisePropertyChanged("StatusText")
        End Set
    End Property

    Private _StatusIcon As BitmapImage

    Public Property StatusIcon As BitmapImage
        Get
            Return _StatusIcon
        End Get
        Set(value As BitmapImage)
            _StatusIcon = value
            RaisePropertyChanged("StatusIcon")
        End Set
    End Property

    ''' <summary>
    ''' CanExecute is read from the tab only when RaiseCanExecuteChanged fires, and Guardar's
    ''' Boolean result is discarded. The lambdas read _TabBase only when run, so building them
    ''' before the constructor assigns it does no harm.
    ''' </summary>
    Public Property GuardarCambiosCommand As Comando = New Comando(Literals.Save, Sub(obj) Guardar, Function(obj) _TabBase.EstaModificado())

    Public Property CerrarCommand As Comando = New Comando(Literals.Close, Sub(obj) _TabBase.Cerrar())

    Public Property CerrarTodosMenosEsteCommand As Comando = New Comando(Literals.CloseAllButThis, Sub(obj) _TabBase.CerrarTodosMenosEste())

    Public Property CerrarTodosLosGuardadosCommand As Comando = New Comando(Literals.CloseAllSaved, Sub(obj) _TabBase.CerrarTodosLosGuardados())

    Public Property CerrarTodosLosNoGuardablesCommand As Comando = New Comando(Literals.CloseAllTemporals, Sub(obj) _TabBase.CerrarTodosLosNoGuardables())

    Public Property CerrarTodosCommand As Comando = New Comando(Literals.CloseAll, Sub(obj) _TabBase.CerrarTodos())

    ''' <summary>
    ''' TabBase.CloseTab calls this after the tab leaves its owner; by default it does nothing.
    ''' </summary>
    Public Overridable Sub ClearResources()

    End Sub
End Class
End Namespace
