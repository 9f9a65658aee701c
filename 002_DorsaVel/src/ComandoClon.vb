Imports System.Reflection
Imports System.Windows.Input
Imports ValmeZo

''' <summary>
''' Implementación del <see cref="ICommand"/> para <see cref="Clon"/>
''' </summary>
Partial Friend Class ComandoClon
    Implements ICommand

#Region "Adds"
    ''' <summary>
    ''' PropertyInfo de la propiedad
    ''' </summary>
    Friend ReadOnly PropertyInfo As PropertyInfo
    Public Sub New(ByVal clonOrigen As Clon, ByVal p As PropertyInfo)
        Me.Clon = clonOrigen
        Me.PropertyInfo = p
    End Sub

    ''' <summary>
    ''' Retorna la propiedad a usar
    ''' </summary>
    Public Function Command() As ICommand
        ' The command is read from the original object by property name on every call, so a
        ' command replaced on the original is used at once.
        Return Clon.Original.GetType.GetProperty(PropertyInfo.Name).GetGetMethod.Invoke(Clon.Original, Nothing)
    End Function

#End Region

    ''' <summary>
    ''' Si se puede ejecutar
    ''' </summary>
    Public Function CanExecute() As Boolean
        Return CanExecute(Nothing)
    End Function

    Public Function CanExecute(parameter As Object) As Boolean Implements ICommand.CanExecute
        ' A property holding no command makes this command unavailable instead of throwing.
        If Command() Is Nothing Then Return False
        Return Command().CanExecute(parameter)
    End Function

    Public Event CanExecuteChanged As EventHandler Implements ICommand.CanExecuteChanged

    Public Sub Execute(parameter As Object) Implements ICommand.Execute
        Try
            Clon.EjecutaInformandoCambios(Sub() Command.Execute(parameter))
        Catch ex As Exception
            UserInteraction.Box(ex)
            ex.ExcepcionSilenciosa
        End Try
    End Sub
    ''' <summary>
    ''' Llama al evento que avisa que el comando cambio
    ''' </summary>
    ''' <remarks>
    '''Llamarla para propagar el cambio a la UI
    ''' </remarks>
    Public Sub RaiseCanExecuteChanged()
        RaiseEvent CanExecuteChanged(Me, EventArgs.Empty)
    End Sub
End Class
