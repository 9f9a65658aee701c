' Mirrors a model object's marked properties onto this view-model clon and, optionally, writes
' changes back to the model. The constructor loads every marked property from the model, and when
' the model raises PropertyChanged it reloads only the changed property. With AutosaveModel on,
' NotifyPropertyChanged and the action built by SetAction both push values into the model.
' SaveModel pushes all values on demand.
Imports System.ComponentModel
Imports System.Reflection
Imports Crono
Imports ValmeZo
Imports Crono.Sql

Partial Public Class ViewModelClon(Of T)
    Inherits Clon
    Implements IViewModel

    ''' <summary>
    ''' Off by default. When True, changes made on this object are copied into the model as they
    ''' happen.
    ''' </summary>
    Public Property AutosaveModel As Boolean = False

    Public Sub New(newModel As T, view As Object)
        MyBase.New(view)
        Me.Model = newModel
        LoadModel(True)

        If TypeOf Model Is INotifyPropertyChanged Then
            AddHandler DirectCast(newModel, INotifyPropertyChanged).PropertyChanged, AddressOf OnINotifyModel_PropertyChange
        End If
    End Sub

    Private Sub OnINotifyModel_PropertyChange(sender As Object, e As ComponentModel.PropertyChangedEventArgs)
        ' A model property that is not marked has no match here, so changing it causes no reload.
        Dim prop = ModelProperties.FirstOrDefault(Function(p) p.Name = e.PropertyName)
        If prop IsNot Nothing Then
            LoadPropertyFromModel(prop, False)
        End If
    End Sub

    Public Overrides Sub NotifyPropertyChanged(<Runtime.CompilerServices.CallerMemberName> Optional propertyName As String = Nothing)
        ' The model is saved before the base notification runs, so handlers of that notification
        ' already see the updated model.
        If AutosaveModel AndAlso propertyName.IsNotNullOrEmpty Then
            Dim prop = GetModelPropertyByName(propertyName)
            If prop IsNot Nothing Then
                SaveModelProperty(prop)
            End If
        End If

        MyBase.NotifyPropertyChanged(propertyName)
    End Sub

    Protected Overrides Function SetAction(prop As Reflection.PropertyInfo, value As Object) As Action
        Dim originalAction = MyBase.SetAction(prop, value)

        ' The flag is read when the action is built, not when it later runs.
        If AutosaveModel Then
            Dim modelProperty = GetModelPropertyByName(prop.Name)
            If modelProperty IsNot Nothing Then
                Return Sub()
                           originalAction.Invoke
                           SetModelProperty(modelProperty, value)
                       End Sub
            End If
        End If

        Return originalAction
    End Function

    Private Function GetModelPropertyByName(name As String) As Reflection.PropertyInfo
        ' Each lookup enumerates ModelProperties again, repeating the reflection scan, and returns
        ' Nothing when no property matches.
        Return ModelProperties.FirstOrDefault(Function(p) p.Name = name)
    End Function

    Protected Iterator Function ModelProperties() As IEnumerable(Of System.Reflection.PropertyInfo)
        ' Marked properties are found on Original's type but resolved on Model's type by name.
        ' They are sorted by Posicion, then by name, so (1,"Z"), (2,"B"), (1,"A") yields A, Z, B.
        Dim propertyNames = Original.GetType.GetProperties.Select(Function(p) New With {p, .att = DirectCast(p.GetCustomAttribute(GetType(ModelProperty)), ModelProperty)}).
                                                           Where(Function(a) a.att IsNot Nothing).
                                                           OrderBy(Function(a) a.att.Posicion).ThenBy(Function(a) a.p.Name).Select(Function(a) a.p.Name).ToList
        For Each name As String In propertyNames
            Dim prop = Model.GetType.GetProperty(name)
            ' Because this is an iterator, the exception is thrown only when enumeration reaches
            ' the missing name.
            If prop Is Nothing Then Throw New ApplicationException(String.Format(Language.Literals.ThePropertyParameterBetweenQuotesNotExistsInModelParameterBetweenParentheses, name, Original.GetType.ToString))

            Yield prop
        Next

    End Function

    Public Sub LoadModel() Implements IViewModel.LoadModel
        LoadModel(False)
    End Sub
    Private Sub LoadModel(isInitialLoad As Boolean)
        Dim previousState = AutosaveModel
        ' Autosave is switched off during the load so that values read from the model are not
        ' written straight back to it. The previous setting is restored afterwards.
        AutosaveModel = False
        For Each prop In ModelProperties
            LoadPropertyFromModel(prop, isInitialLoad)
        Next
        AutosaveModel = previousState
    End Sub

    Private Sub LoadPropertyFromModel(prop As Reflection.PropertyInfo, isInitialLoad As Boolean)
        Try
            Dim value = ExtensionesDeMethodInfo.Invoke(prop.GetMethod, Model)
            ' The third argument is False only during the constructor's initial load.
            Setter(prop.Name, value, Not isInitialLoad)
        Catch ex As Exception
            Throw
        End Try
    End Sub

    Public Sub SaveModel() Implements IViewModel.SaveModel
        For Each prop In ModelProperties
            SaveModelProperty(prop)
        Next
    End Sub

    Public Sub SaveModelProperty(prop As Reflection.PropertyInfo)
        Dim value = Getter(prop.Name)
        SetModelProperty(prop, value)
    End Sub


    Private Sub SetModelProperty(modelProperty As Reflection.PropertyInfo, value As Object)
        ' Models implementing IClonado are written through their own Clon setter. Other models are
        ' written by reflection, and read-only properties are silently skipped.
        If GetType(IClonado).IsAssignableFrom(Model.GetType) Then
            DirectCast(CObj(Model), IClonado).Clon.Setter(modelProperty.Name, value, True)
        ElseIf modelProperty.CanWrite Then
            ExtensionesDeMethodInfo.Invoke(modelProperty.SetMethod, Model, value)
        End If
    End Sub
End Class
