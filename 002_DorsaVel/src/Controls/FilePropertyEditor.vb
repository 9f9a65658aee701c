' Edits a FileInfo property through an open-file dialog, started from double-click or the Edit
' command, and shows the file's full path.
Imports System.Reflection
Imports DorsaVel.Controls

Namespace Controls
    Public Class FilePropertyEditor
        Inherits PropertyEditor(Of IO.FileInfo)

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
            ' The dialog starts in the folder of the current file. With no file set, the initial
            ' directory is Nothing.
            With OpenFileDialog.CreateNew(New OpenFileDialogOptions() With {.InitialDirectory = Value?.Directory})
                ' Confirming returns a FileInfo for the chosen name. Cancelling returns the
                ' current value, leaving the property unchanged.
                If .ShowDialog Then
                    Return New IO.FileInfo(.FileName)
                Else
                    Return Value
                End If
            End With

        End Function

        Public Overrides Function Commands() As IEnumerable(Of Comando)
            Return {EditCommand, ClearCommand}
        End Function

        Public Overrides Sub OnDoubleClick()
            EditValue()
        End Sub

        Public Overrides Function DisplayText() As String
            Return Value?.FullName
        End Function

    End Class
End Namespace
