Imports System.Reflection

Namespace Model
    ''' <summary>
    ''' A view model whose properties marked ModelProperty (in 002, DorsaVel.ModelProperty: matched by
    ''' the attribute's name) stand for the model's properties of the same name: read from the model
    ''' when it is created with loadModel, written back by SaveModel.
    ''' </summary>
    Public MustInherit Class ViewModel(Of T)
        Inherits ViewModelBase(Of T)

        Public Sub New(model As T, loadModel As Boolean)
            MyBase.New(model)
            If loadModel Then Me.LoadModel()
        End Sub

        ''' <summary>Pairs of a marked property of this view model and the model's property of that name.</summary>
        Private Iterator Function PropiedadesDelModelo() As IEnumerable(Of (Vista As PropertyInfo, Modelo As PropertyInfo))
            If Model Is Nothing Then Return
            For Each p In Me.GetType.GetProperties(BindingFlags.Public Or BindingFlags.Instance)
                If Not p.GetCustomAttributes(True).Any(Function(a) a.GetType.Name = "ModelProperty") Then Continue For
                Dim m = Model.GetType.GetProperty(p.Name, BindingFlags.Public Or BindingFlags.Instance)
                If m IsNot Nothing Then Yield (p, m)
            Next
        End Function

        Public Sub LoadModel()
            For Each par In PropiedadesDelModelo()
                If par.Vista.CanWrite AndAlso par.Modelo.CanRead Then par.Vista.SetValue(Me, par.Modelo.GetValue(Model))
            Next
            NotifySomePropertiesMightHaveChanged()
        End Sub

        Public Sub SaveModel()
            For Each par In PropiedadesDelModelo()
                If par.Vista.CanRead AndAlso par.Modelo.CanWrite Then par.Modelo.SetValue(Model, par.Vista.GetValue(Me))
            Next
        End Sub
    End Class
End Namespace
