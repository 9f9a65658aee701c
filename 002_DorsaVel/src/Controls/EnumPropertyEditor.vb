' Edits enum properties in place and cycles through the enum's values on double-click. Each value
' shows its description when it has one.
Imports System.Reflection
Imports Crono.Sql
Imports DorsaVel.Controls

Namespace Controls
    Public Class EnumPropertyEditor
        Inherits CommonPropertyTypesEditor(Of [Enum])

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        Public Overrides Sub OnDoubleClick()
            Dim enumValues As Array
            Dim pos As Integer

            ' Values come from the property's declared type in declaration order, and the first
            ' follows the last. For values A, B, C with C set, IndexOf gives 2 and pos becomes 3;
            ' since 3 <= 3, pos wraps to 0 and A is selected. An unset value gives -1, which also
            ' selects the first value.
            enumValues = [Property].PropertyType.GetEnumValues
            pos = Array.IndexOf(enumValues, Value) + 1
            If enumValues.Length <= pos Then pos = 0
            SetValue(enumValues(pos))
        End Sub

        Public Overrides Function DisplayText() As String
            Dim result As String
            result = Value?.DescriptionAttribute
            If result.IsNullOrEmpty Then
                result = Value?.ToString
            End If
            Return result
        End Function

    End Class
End Namespace
