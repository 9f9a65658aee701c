' Edits properties typed as ValueType with the shared inline editor, value panel and Edit and
' Clear commands. It adds nothing beyond its constructors.
Imports System.Reflection
Imports DorsaVel.Controls
Namespace Controls
    Public Class ValueTypePropertyEditor
        Inherits CommonPropertyTypesEditor(Of ValueType)

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

    End Class
End Namespace
