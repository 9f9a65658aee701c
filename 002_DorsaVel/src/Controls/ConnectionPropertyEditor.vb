' Edits a property that holds an IDataSource. Editing opens the data-source selection panel with
' the current value preselected. Double-click starts that edit, and Edit and Clear are offered as
' commands.
Imports System.Reflection
Imports Crono.Sql
Imports DorsaVel.Controls

Namespace Controls
    Public Class ConnectionPropertyEditor
        Inherits PropertyEditor(Of IDataSource)

        Public Sub New(obj As Object)
            MyBase.New(obj)
        End Sub

        Public Sub New(obj As Object, node As InstanceNode)
            MyBase.New(obj, node)
        End Sub

        Public Sub New(prop As PropertyInfo, obj As Object, node As InstanceNode)
            MyBase.New(prop, obj, node)
        End Sub

        Public Overrides Function ShowEditor(t As Type) As Object
            Return Paneles.PanelDataSource.Select(New Paneles.PanelDataSourceOptions() With {.DefaultValue = Value})
        End Function

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {EditCommand, ClearCommand}
        End Function

        Public Overrides Sub OnDoubleClick()
            EditValue()
        End Sub

        ''' <summary>
        ''' Shows a fixed label whenever a source is set and nothing when unset, so the text never
        ''' reveals which source is chosen.
        ''' </summary>
        Public Overrides Function DisplayText() As String
            If Value IsNot Nothing Then
                Return "DATA SOURCE"
            Else
                Return Nothing
            End If
        End Function

    End Class
End Namespace
