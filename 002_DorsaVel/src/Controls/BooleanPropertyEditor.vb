' Edits a Boolean property without an inline editor. Double-clicking flips the value, and the
' shown text is the value's CronoSerialize form.
Imports System.Reflection
Imports Crono.Sql
Imports DorsaVel.Controls
Namespace Controls
    Public Class BooleanPropertyEditor
        Inherits CommonPropertyTypesEditor(Of Boolean)

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        ''' <summary>
        ''' Returning False overrides the inherited True, so this editor never swaps in the shared
        ''' edit view. The value changes only by toggling or through commands.
        ''' </summary>
        Public Overrides Function AllowEditMode() As Object
            Return False
        End Function

        Public Overrides Sub OnDoubleClick()
            SetValue(Not Value)
        End Sub

        Public Overrides Function DisplayText() As String
            Return Value.CronoSerialize
        End Function
    End Class
End Namespace
