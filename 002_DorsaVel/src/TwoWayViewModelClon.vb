' View model copy that saves to its model automatically and, when the model is an IClonado,
' reloads values whenever the clone reports changes.
Imports System.ComponentModel

Public Class TwoWayViewModelClon(Of T)
    Inherits ViewModelClon(Of T)

    Public Sub New(model As T, view As Object)
        MyBase.New(model, view)
        MyBase.AutosaveModel = True
        'sync change

        If GetType(IClonado).IsAssignableFrom(model.GetType) Then
            AddHandler CType(CObj(model), IClonado).Clon.PropertyChanged, AddressOf ReloadProperty
        End If
    End Sub

    Private Sub ReloadProperty(sender As Object, e As PropertyChangedEventArgs)
        ' A null property name means everything changed, so the whole model is reloaded.
        If e.PropertyName IsNot Nothing Then
            Me.LoadUpdatedProperty(e.PropertyName)
        Else
            Me.LoadModel()
        End If
    End Sub

    Private Sub LoadUpdatedProperty(propertyName)
        Dim asave = Me.AutosaveModel
        ' Autosave is off while the clone's value is copied in, so the reload is not written
        ' straight back to the model.
        Me.AutosaveModel = False

        Dim prop = Me.ModelProperties.SingleOrDefault(Function(p) propertyName.Equals(p.Name))
        If prop IsNot Nothing Then
            Dim value = Common.ExtensionesDeMethodInfo.Invoke(prop.GetMethod, Me.Model)
            Me.Setter(prop.Name, value, True)
        End If

        Me.AutosaveModel = asave
    End Sub
End Class
