' Editor for an expression-of-enum property that shows its argument editor only once a value
' exists. On double-click it fills an empty value with the enum's first value.
Namespace Controls
    Public Class IExpresionOfEnumPropertyEditor
        Inherits IExpresionOfPropertyEditor(Of Sql.IExpression(Of System.Enum))

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As Reflection.PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        Protected Overrides Function ShowArgumentEditorView() As Boolean
            Return Me.Value IsNot Nothing AndAlso MyBase.ShowArgumentEditorView()
        End Function

        Public Overrides Sub OnDoubleClick()
            If Me.Value Is Nothing Then
                ' The enum type is the property type's first generic argument, so this branch
                ' needs a Property whose type is generic over an enum; FirstNotNull picks the
                ' first of that enum's values.
                Dim first = Sql.ExtensionesDeEnumerable.FirstNotNull(Of Object)(Me.Property.PropertyType.GetGenericArguments()(0).GetEnumValues)
                Me.SetValue(New Sydadex.Sql.ExpressionOf(Of System.Enum)(Sql.CronoConvert.CreateExpression(first)))
            Else
                If Me.ArgumentTypeEditor IsNot Nothing Then
                    Me.ArgumentTypeEditor.OnDoubleClick()
                End If
            End If
        End Sub

        Public Overrides Function DisplayText() As String
            If Me.Value Is Nothing Then
                Return String.Empty
            Else
                Return MyBase.DisplayText
            End If
        End Function
    End Class
End Namespace
