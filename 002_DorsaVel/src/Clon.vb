' Wraps any object as a dynamic proxy for data binding, routing dynamic member reads and writes
' through reflection to the wrapped object's parameterless properties. When the object is a
' DispatcherObject, those reads run on its dispatcher. The constructor takes snapshots of the
' readable properties and wraps each ICommand property in a ComandoClon, and these lists drive
' change detection. Setter writes through EjecutaInformandoCambios by default, which compares
' every property and command state before and after the write.
Imports System.ComponentModel
Imports System.Dynamic
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Windows.Threading
Imports System.Xaml
Imports ValmeZo

Partial Public Class Clon
    Inherits DynamicObject
    Implements INotifyPropertyChanged

    Public Event PropertyChanged(sender As Object, e As PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

    ''' <summary>
    ''' CallerMemberName fills in the calling member's name, and passing Nothing tells binding
    ''' listeners that all properties may have changed.
    ''' </summary>
    Public Overridable Sub NotifyPropertyChanged(<CallerMemberName> Optional propertyName As String = Nothing)
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Sub NotifySomePropertiesMightHaveChanged()
        NotifyPropertyChanged(Nothing)
        For Each comando In TodosComandos
            comando.RaiseCanExecuteChanged()
        Next
    End Sub
    ''' <summary>
    ''' Bindings are refreshed before the await, so the UI sees the running state, and again after
    ''' the task completes.
    ''' </summary>
    Public Async Function RunTask(task As Task) As Task
        NotifySomePropertiesMightHaveChanged()
        Await task
        NotifySomePropertiesMightHaveChanged()
    End Function

    Public Function RunTask(action As Action, canelationToken As Threading.CancellationToken) As Task
        Return RunTask(Task.Run(action, canelationToken))
    End Function

    Public Function RunTask(action As Action) As Task
        ' Nothing here becomes the default CancellationToken, so the action cannot be cancelled.
        Return RunTask(action, Nothing)
    End Function

    Public Sub Box(message As String)
        NotifySomePropertiesMightHaveChanged()
        Common.UserInteraction.Box(message)
        NotifySomePropertiesMightHaveChanged()
    End Sub

    Public Sub New(obj As Object)
        Original = obj
        ' The list excludes Parent and indexed properties and is sorted by name, so each property
        ' keeps a fixed position that the value snapshots in EjecutaInformandoCambios rely on.
        TodasPropiedades = Original.GetType.GetProperties.Where(
            Function(p) p.CanRead And p.GetGetMethod() IsNot Nothing And Not p.Name = NameOf(Paneles.PanelBase.Parent) AndAlso p.GetIndexParameters.Count = 0).OrderBy(Function(p) p.Name).Select(Function(p) p).ToList
        TodosComandos = Original.GetType.GetProperties.Where(Function(p) GetType(System.Windows.Input.ICommand).IsAssignableFrom(p.GetMethod.ReturnType)).OrderBy(Function(p) p.Name).Select(Function(p) New ComandoClon(Me, p)).ToList
    End Sub

    Friend Function BuscarPropiedad(name As String) As PropertyInfo
        Dim prop As PropertyInfo = Nothing
        Try
            ' The empty type array matches only non-indexed properties; any lookup exception is
            ' swallowed and handled as a missing property.
            prop = Original.GetType.GetProperty(name, New Type() {})
        Catch ex As Exception
        End Try

        If prop Is Nothing Then
            ' On panels, the error is also recorded in BindingExceptions before it is thrown.
            Dim ex As New NullReferenceException($"{Common.Language.Literals.ReferenceToNonExistentPropertyColon} {name}")
            If TypeOf Original Is Paneles.PanelBase Then
                CType(Original, Paneles.PanelBase).BindingExceptions.Add(ex)
            End If
            Throw ex
        End If

        Return prop
    End Function

    Public Overrides Function TryGetMember(binder As GetMemberBinder, ByRef result As Object) As Boolean
        result = Getter(binder.Name)
        ' A value that implements IClonado is replaced by its Clon, so nested objects are exposed
        ' through their own proxy.
        If result IsNot Nothing AndAlso GetType(IClonado).IsAssignableFrom(result.GetType) Then
            result = CType(result, IClonado).Clon
        End If
        ' This always reports success, so a missing property surfaces as the exception thrown by
        ' BuscarPropiedad rather than as a binder failure.
        Return True
    End Function

    Public Overrides Function TrySetMember(binder As SetMemberBinder, value As Object) As Boolean
        Setter(binder.Name, value)
        Return True
    End Function

    Public Function Getter(name As String) As Object
        Dim o As DispatcherObject = TryCast(Original, DispatcherObject)
        Dim resultado As Object = Nothing
        If o Is Nothing Then
            resultado = Common.ExtensionesDeMethodInfo.Invoke(BuscarPropiedad(name).GetMethod, Original)
        Else
            ' Dispatcher.Invoke blocks until the getter has run on the owning thread; failures are
            ' rethrown wrapped in SydadexException with the property and type names.
            o.Dispatcher.Invoke(Sub()
                                    Try
                                        resultado = Common.ExtensionesDeMethodInfo.Invoke(BuscarPropiedad(name).GetMethod, Original)
                                    Catch ex As Exception
                                        Throw New Sql.SydadexException(String.Format(Common.Language.Literals.ProblemGettingPropertyParameterBetweenQuotesOfAParameterBetweenQuotes, name, Original.GetType.ToString), ex, False)
                                    End Try
                                End Sub)
        End If
        If TypeOf resultado Is System.Windows.Input.ICommand Then
            ' Raw commands are swapped for the matching ComandoClon, so callers see the wrapper
            ' whose CanExecute changes this class raises.
            Return (From c As ComandoClon In TodosComandos Where c.PropertyInfo.Name = name).Single
        Else
            Return resultado
        End If
    End Function

    Public Sub EjecutarComando(c As System.Windows.Input.ICommand)
        c.Execute(Nothing)
    End Sub
    ''' <exception cref="Exception">Thrown when there is no property with name in current object</exception>
    Public Sub Setter(name As String, value As Object, Optional notifyChanges As Boolean = True)
        ' If the value equals the current one, nothing is written and no notifications are raised.
        Dim valorOriginal As Object = Getter(name)
        If Not Sql.SydadexConvert.IsEqual(value, valorOriginal) Then
            Dim prop = BuscarPropiedad(name)
            ' A Nothing value skips this type check.
            If value IsNot Nothing AndAlso Not prop.PropertyType.IsAssignableFrom(value.GetType) Then
                Throw New Exception(String.Format(Common.Language.Literals.PropertyParameterBetweenQuotesLinkedToIncorrectType, name))
            End If
            ' A property without a setter is skipped without any error.
            If prop.SetMethod IsNot Nothing Then
                If notifyChanges Then
                    EjecutaInformandoCambios(SetAction(prop, value))
                Else
                    SetAction(prop, value).Invoke
                End If
            End If
        End If
    End Sub

    Protected Overridable Function SetAction(prop As PropertyInfo, value As Object) As Action
        Return Sub()
                   Common.ExtensionesDeMethodInfo.Invoke(prop.SetMethod, Original, value)
               End Sub
    End Function

    Public Overridable Sub EjecutaInformandoCambios(a As Action)
        ' Failing getters yield Nothing, and failing CanExecute calls yield False, so a single bad
        ' member does not stop the snapshot.
        Dim valores = (From p In TodasPropiedades Select Sql.CoreModule.Try(Function() Getter(p.Name), Nothing)).ToList
        Dim puedenEjecutar = (From c In TodosComandos Select Sql.CoreModule.Try(Function() c.CanExecute, False)).ToList
        a.Invoke()
        For Each p In TodasPropiedades
            ' IndexOf finds each property's position in the snapshot; for example, the fourth
            ' property is compared against valores(3).
            If Not Sql.SydadexConvert.IsEqual(valores(TodasPropiedades.IndexOf(p)), Getter(p.Name)) Then
                NotifyPropertyChanged(p.Name)
            End If
        Next
        For Each c In TodosComandos
            ' Only commands whose CanExecute result differs from the pre-action snapshot raise
            ' CanExecuteChanged.
            If puedenEjecutar(TodosComandos.IndexOf(c)) <> c.CanExecute Then
                c.RaiseCanExecuteChanged()
            End If
        Next
    End Sub

End Class
