Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Input
Imports System.Windows.Media
Imports ValmeZo

''' <summary>
''' The command of menus, ribbons, buttons and bindings: a caption (Name) and an icon, the action it
''' runs with the command parameter, when it can run, an optional check state (a function, or a
''' property of DataContext compared with BindingParameter) and sub-commands that make it a submenu.
''' </summary>
Public Class Comando
    Inherits Freezable
    Implements ICommand, INotifyPropertyChanged

#Region "Shared"

    ''' <summary>
    ''' A command that never runs, for places that need a command but have none yet.
    ''' </summary>
    Public Shared ReadOnly ComandoDeshabilitado As New Comando(Sub() Return, Function() False)

#End Region

#Region "Fields"

    Private ReadOnly Accion As [Delegate]

    Private ReadOnly PuedeEjecutar As Predicate(Of Object)

    Private ReadOnly CanExecuteHandlers As New List(Of EventHandler)

    Private LastParameter As Object

    Private _IsEnabled As Boolean = True

#End Region

#Region "Constructors"

    ''' <summary>
    ''' A command declared in XAML: it runs the bound Command (a form's Open or Folder button,
    ''' CommandConverterType giving its caption and icon).
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(action As Action(Of Object))
        Me.Accion = action
    End Sub

    ''' <summary>
    ''' Any delegate of none or one parameter, e.g. an Action(Of GridColumnBase): the command
    ''' parameter is handed to it.
    ''' </summary>
    Public Sub New(action As [Delegate])
        Me.Accion = action
    End Sub

    Public Sub New(action As Action(Of Object), canExecute As Predicate(Of Object))
        Me.Accion = action
        Me.PuedeEjecutar = canExecute
    End Sub

    Public Sub New(name As String, action As Action(Of Object))
        Me.New(action)
        Me.Name = name
    End Sub

    Public Sub New(name As String, action As Action(Of Object), canExecute As Predicate(Of Object))
        Me.New(action, canExecute)
        Me.Name = name
    End Sub

    ''' <summary>
    ''' A submenu: the command itself runs nothing, its sub-commands do.
    ''' </summary>
    Public Sub New(name As String, subComandos As IEnumerable(Of Comando))
        Me.Name = name
        Me.SubComandos = subComandos
    End Sub

    Public Sub New(name As String, canExecute As Predicate(Of Object), subComandos As IEnumerable(Of Comando))
        Me.New(name, subComandos)
        Me.PuedeEjecutar = canExecute
    End Sub

    ''' <summary>
    ''' A check command: isChecked tells whether it shows checked.
    ''' </summary>
    Public Sub New(name As String, isChecked As Func(Of Boolean), action As Action(Of Object))
        Me.New(name, action)
        Me.IsCheckedFunction = isChecked
    End Sub

    Public Sub New(name As String, isChecked As Func(Of Boolean), action As Action(Of Object), canExecute As Predicate(Of Object))
        Me.New(name, action, canExecute)
        Me.IsCheckedFunction = isChecked
    End Sub

    Public Sub New(isChecked As Func(Of Boolean), action As Action(Of Object), canExecute As Predicate(Of Object))
        Me.New(action, canExecute)
        Me.IsCheckedFunction = isChecked
    End Sub

    ''' <summary>
    ''' The bar item built from this command gets dataContext as its DataContext.
    ''' </summary>
    Public Sub New(dataContext As Object, name As String, action As Action(Of Object))
        Me.New(name, action)
        Me.DataContext = dataContext
    End Sub

    ''' <summary>
    ''' A check command bound to a property of dataContext: checked while the property
    ''' (bindingPath) equals bindingParameter.
    ''' </summary>
    Public Sub New(dataContext As Object, bindingPath As String, bindingParameter As Object, name As String, action As Action(Of Object))
        Me.New(dataContext, name, action)
        Me.BindingPath = bindingPath
        Me.BindingParameter = bindingParameter
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' The caption shown in menus and buttons.
    ''' </summary>
    Public Property Name As String

    ''' <summary>
    ''' The caption, for views that bind Caption.
    ''' </summary>
    Public ReadOnly Property Caption As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Identifies a command within a list (see FindCommandById).
    ''' </summary>
    Public Property Id As String

    Public Property Icono As ImageSource

    Public Property DataContext As Object

    ''' <summary>
    ''' The bar item built from this command is hidden while the command cannot run.
    ''' </summary>
    Public Property BindVisibility As Boolean

    Public Property BindingPath As String

    Public Property BindingParameter As Object

    Public Property IsCheckedFunction As Func(Of Boolean)

    Private _SubComandos As IEnumerable(Of Comando) = Array.Empty(Of Comando)()
    ''' <summary>
    ''' Never Nothing: an empty list when the command has no submenu.
    ''' </summary>
    Public Property SubComandos As IEnumerable(Of Comando)
        Get
            Return _SubComandos
        End Get
        Set(value As IEnumerable(Of Comando))
            _SubComandos = If(value, Array.Empty(Of Comando)())
        End Set
    End Property

    Public ReadOnly Property IsCheckable As Boolean
        Get
            Return IsCheckedFunction IsNot Nothing OrElse BindingPath IsNot Nothing
        End Get
    End Property

    Public ReadOnly Property IsChecked As Boolean
        Get
            Try
                If IsCheckedFunction IsNot Nothing Then Return IsCheckedFunction.Invoke()
                If BindingPath IsNot Nothing AndAlso DataContext IsNot Nothing Then
                    Dim value = DataContext.GetType.GetProperty(BindingPath)?.GetValue(DataContext)
                    Return Object.Equals(value, BindingParameter)
                End If
            Catch ex As Exception
                ex.ExcepcionSilenciosa
            End Try
            Return False
        End Get
    End Property

    ''' <summary>
    ''' The result of the last CanExecute, so bindings can follow it.
    ''' </summary>
    Public ReadOnly Property IsEnabled As Boolean
        Get
            Return _IsEnabled
        End Get
    End Property

#End Region

#Region "XAML"

    Public Shared ReadOnly CommandProperty As DependencyProperty = DependencyProperty.Register("Command", GetType(ICommand), GetType(Comando), New PropertyMetadata(Nothing))

    ''' <summary>
    ''' The command a Comando declared in XAML (one without its own action) runs.
    ''' </summary>
    Public Property Command As ICommand
        Get
            Return GetValue(CommandProperty)
        End Get
        Set(value As ICommand)
            SetValue(CommandProperty, value)
        End Set
    End Property

    Private _CommandConverterType As String

    ''' <summary>
    ''' The kind of a XAML-declared command, which gives its caption and icon when none is set:
    ''' Open (open the file), Folder (choose a file or folder), Delete, Edit.
    ''' </summary>
    Public Property CommandConverterType As String
        Get
            Return _CommandConverterType
        End Get
        Set(value As String)
            _CommandConverterType = value
            Dim imagen As String = Nothing
            Select Case value
                Case "Open"
                    imagen = "/Resources/img/16x16/folder.png"
                    If Name Is Nothing Then Name = Language.Literals.Open
                Case "Folder"
                    imagen = "/Resources/img/16x16/folder_closed.png"
                    If Name Is Nothing Then Name = Language.Literals.Folder
                Case "Delete"
                    imagen = "/Resources/img/16x16/delete.png"
                    If Name Is Nothing Then Name = Language.Literals.Delete
                Case "Edit"
                    imagen = "/Resources/img/16x16/edit.png"
                    If Name Is Nothing Then Name = Language.Literals.Edit
            End Select
            If Icono Is Nothing AndAlso imagen IsNot Nothing Then Icono = Recursos.BitmapImage(imagen)
        End Set
    End Property

    Protected Overrides Function CreateInstanceCore() As Freezable
        Return New Comando
    End Function

#End Region

#Region "ICommand"

    Public Function CanExecute() As Boolean
        Return CanExecute(Nothing)
    End Function

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        LastParameter = parameter
        Dim result As Boolean = True
        ' Only a XAML-declared Comando (created on the UI thread) reads its Command property.
        If Accion Is Nothing AndAlso PuedeEjecutar Is Nothing AndAlso CheckAccess() AndAlso Command IsNot Nothing Then
            result = Command.CanExecute(parameter)
        ElseIf PuedeEjecutar IsNot Nothing Then
            Try
                result = PuedeEjecutar.Invoke(parameter)
            Catch ex As Exception
                ' A failing condition disables the command instead of breaking the view.
                ex.ExcepcionSilenciosa
                result = False
            End Try
        End If
        If result <> _IsEnabled Then
            _IsEnabled = result
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsEnabled)))
        End If
        Return result
    End Function

    Public Sub Execute()
        Execute(Nothing)
    End Sub

    ''' <summary>
    ''' Runs the action unless the command cannot run now. Errors are shown to the user; the
    ''' command states are refreshed afterwards, as the action may have changed them.
    ''' </summary>
    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        If Accion Is Nothing Then
            If CheckAccess() AndAlso Command IsNot Nothing AndAlso CanExecute(parameter) Then Command.Execute(parameter)
            Return
        End If
        If Not CanExecute(parameter) Then Return
        Try
            Dim simple = TryCast(Accion, Action(Of Object))
            If simple IsNot Nothing Then
                simple.Invoke(parameter)
            ElseIf Accion.Method.GetParameters.Length = 0 Then
                Accion.DynamicInvoke()
            Else
                Accion.DynamicInvoke(parameter)
            End If
        Catch ex As Reflection.TargetInvocationException When ex.InnerException IsNot Nothing
            UserInteraction.Box(ex.InnerException)
        Catch ex As Exception
            UserInteraction.Box(ex)
        End Try
        If IsCheckable Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsChecked)))
    End Sub

    ''' <summary>
    ''' Handlers are also given to the CommandManager, so WPF asks again after user input.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            SyncLock CanExecuteHandlers
                CanExecuteHandlers.Add(value)
            End SyncLock
            If PuedeEjecutar IsNot Nothing Then AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            SyncLock CanExecuteHandlers
                CanExecuteHandlers.Remove(value)
            End SyncLock
            If PuedeEjecutar IsNot Nothing Then RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
            Dim handlers As EventHandler()
            SyncLock CanExecuteHandlers
                handlers = CanExecuteHandlers.ToArray
            End SyncLock
            For Each handler In handlers
                handler.Invoke(sender, e)
            Next
        End RaiseEvent
    End Event

    ''' <summary>
    ''' Tells the controls bound to this command to ask CanExecute again (and to re-read IsEnabled
    ''' and IsChecked). Callable from any thread: the UI part runs on the application's dispatcher.
    ''' </summary>
    Public Sub RaiseCanExecuteChanged()
        Dim dispatcher = Application.Current?.Dispatcher
        If dispatcher IsNot Nothing AndAlso Not dispatcher.CheckAccess Then
            dispatcher.BeginInvoke(New Action(AddressOf RaiseCanExecuteChanged))
            Return
        End If
        CanExecute(LastParameter)
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
        If IsCheckable Then RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(NameOf(IsChecked)))
    End Sub

#End Region

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

    Public Overrides Function ToString() As String
        Return If(Name, Id)
    End Function

End Class
