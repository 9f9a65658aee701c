' Editor for a property whose value is an object chosen by type. It shows the value's type name
' and offers New, which constructs the first creator class of the current Type, plus Clear; it
' opens no edit dialog.
Namespace Controls
    Public Class SDLPropertyEditor
        Inherits PropertyEditor

        Public Sub New(obj As Object)
            MyBase.New(obj)
            ' New is enabled only while the value is empty and at least one creator class exists;
            ' when the class list is Nothing, the comparison yields False.
            NewCommand = New Comando(Common.Language.Literals._New, Sub() Me.NewSDLObject, Function() Me.GetValue Is Nothing AndAlso Me.CreatorClases?.Count > 0)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
            NewCommand = New Comando(Common.Language.Literals._New, Sub() Me.NewSDLObject, Function() Me.GetValue Is Nothing AndAlso Me.CreatorClases?.Count > 0)
        End Sub

        Public Sub New(prop As Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
            NewCommand = New Comando(Common.Language.Literals._New, Sub() Me.NewSDLObject, Function() Me.GetValue Is Nothing AndAlso Me.CreatorClases?.Count > 0)
        End Sub

        Public Overrides Sub OnDoubleClick()
        End Sub

        Private Sub NewSDLObject()
            Me.SetValue(Sql.ExtensionesDeType.InvokeConstructor(Me.CreatorClases.First))
        End Sub

        ''' <summary>
        ''' Once a value exists, its runtime type drives CreatorClases, not the declared property
        ''' type.
        ''' </summary>
        Public Overrides ReadOnly Property Type As Type
            Get
                If Me.GetValue IsNot Nothing Then Return Me.GetValue.GetType
                If Me.Property IsNot Nothing Then Return Me.Property.PropertyType
                Return GetType(Object)
            End Get
        End Property

        Public ReadOnly Property CreatorClases As IEnumerable(Of Type)
            Get
                Return Common.ExtensionesDeType.CreatorClasses(Me.Type)
            End Get
        End Property

        Public Property NewCommand As Comando

        ''' <summary>
        ''' NewCommand's enabled state depends on the value, so it is refreshed after each write.
        ''' </summary>
        Protected Overrides Sub RaiseValueChanged()
            MyBase.RaiseValueChanged()
            Me.NewCommand.RaiseCanExecuteChanged()
        End Sub

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {Me.NewCommand, ClearCommand}
        End Function

        Public Overrides Function ShowEditor(t As Type) As Object
            Return Nothing
        End Function

        ''' <summary>
        ''' Shows the value's type, through SDLOrName, rather than the value's own text.
        ''' </summary>
        Public Overrides Function DisplayText() As String
            Dim val = Me.GetValue
            If val Is Nothing Then Return Nothing

            Return Common.ExtensionesDeType.SDLOrName(val.GetType)
        End Function

    End Class
End Namespace
